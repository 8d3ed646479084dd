''' <summary>
''' Categories form a tree through Parent and Children, but nothing here keeps the two sides in
''' step, so setting one leaves the other to the caller. Children is a settable List, so it can be
''' replaced outright as well as edited in place.
''' </summary>
Public Interface ICvCategory
    ''' <summary>
    ''' Represents the ID of the current relational object.
    ''' </summary>
    ''' <value>An identifier of the current relational object.
    ''' </value>
    ''' <returns>A <see cref="System.Int32"/> value representing the
    ''' identifier of the current relational object.</returns>
    Property [ID]() As Integer

    ''' <summary>
    ''' Represents the relational parent object of the current relational
    ''' object.
    ''' </summary>
    ''' <value>Defines the parent object of the current relational
    ''' object.</value>
    ''' <returns>An <see cref="FenviNor.ICvCategory" /> object
    ''' representing the relational parent object of the current 
    ''' object.</returns>
    Property Parent() As ICvCategory

    ''' <summary>
    ''' Returns the relational children objects of the current relational
    ''' object.
    ''' </summary>
    ''' <value>A list of children objects of the current object.</value>
    ''' <returns>A <see cref="System.Collections.Generic.List(Of FenviNor.ICvCategory)"/> instance
    ''' representing the relational children objects collection of 
    ''' the current object.</returns>
    Property Children() As List(Of ICvCategory)

    ''' <summary>
    ''' Represents the title of the current relational object.
    ''' </summary>
    ''' <value>A string value representing the title of the 
    ''' current relational object.</value>
    ''' <returns>A <see cref="System.String"/> value representing the
    ''' title of the current relational object.</returns>
    Property Title() As String

    ''' <summary>
    ''' Returns the permission value.
    ''' </summary>
    ''' <value>An integer value representing the permission.</value>
    ''' <returns>An integer value representing the permission.</returns>
    Property PermissionValue() As Integer

    ''' <summary>
    ''' Represents the home status of the current relational object.
    ''' </summary>
    ''' <value>A integer value representing the home status of the
    ''' current relational object.</value>
    ''' <returns>A <see cref="System.Int32"/> value representing the Home 
    ''' status of the current relational object.</returns>
    Property HomeStatus() As Integer
End Interface
