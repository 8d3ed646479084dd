Imports System.Collections

''' <summary>
''' Same context and services as IAssertor, but answers with a Boolean.
''' </summary>
Public Interface ICondition

    Function Execute(ByVal context As Hashtable, ByVal services As System.IServiceProvider) As Boolean

End Interface
