''' <summary>
''' Read-write contract for one catalogue record; the interface itself checks nothing, so
''' implementers decide how values are validated. Several values that look numeric are strings:
''' Duration is kept as "HH:mm:ss" text and Year as text. LocationReference is a Long. DateBroadcast
''' is nullable, and Nothing means the record has no broadcast date. Package_Type uses the
''' ClkPackage.ObjectType enumeration, so this interface depends on ClkPackage.
''' </summary>
Public Interface ICvdbRecord
    ''' <summary>
    ''' An identifier used to categorise similar records.
    ''' </summary>
    ''' <returns>An integer representing the category ID.</returns>
    Property CategoryID() As Integer

    ''' <summary>
    ''' A unique identifier for this record.
    ''' </summary>
    ''' <returns>An integer representing the record ID.</returns>
    Property [ID]() As Integer

    ''' <summary>
    ''' A one-line title of this record.
    ''' </summary>
    ''' <returns>A string containing the record's title.</returns>
    Property Title() As String

    ''' <summary>
    ''' An estimated running length for this record in "HH:mm:ss" format.
    ''' </summary>
    ''' <returns>A string containing the record's estimated running length.</returns>
    Property Duration() As String

    ''' <summary>
    ''' A publication year of this record.
    ''' </summary>
    ''' <returns>A string containing the record's publication year.</returns>
    Property Year() As String

    ''' <summary>
    ''' A producer or publisher of this material.
    ''' </summary>
    ''' <returns>A string containing the producer or publisher.</returns>
    Property Producer() As String

    ''' <summary>
    ''' An exclusive unique identifier for this record.
    ''' </summary>
    ''' <returns>A string containing the record's unique identifier.</returns>
    Property Identifier() As String

    ''' <summary>
    ''' A distributor of this material.
    ''' </summary>
    ''' <returns>A string containing the distributor's company or name.</returns>
    Property Distributor() As String

    ''' <summary>
    ''' A detailed description of this record.
    ''' </summary>
    ''' <returns>A string containing the record's description.</returns>
    Property Description() As String

    ''' <summary>
    ''' Curriculum level of this record.
    ''' </summary>
    ''' <returns>A string containing curriculum level of the record.</returns>
    Property GradeLevel() As String

    ''' <summary>
    ''' A reference used by the system locating the storing location of
    ''' this record.
    ''' </summary>
    ''' <returns>An integer value representing a location reference.</returns>
    Property LocationReference() As Long

    ''' <summary>
    ''' A license code for this record. This is not required.
    ''' </summary>
    ''' <returns>A string containing the record's license code.</returns>
    Property LicenseKey() As String

    ''' <summary>
    ''' Digital rights management (DRM) protected or not.
    ''' </summary>
    ''' <returns>An integer representing the record is protected or not.</returns>
    Property ProtectedValue() As Integer

    ''' <summary>
    ''' The record's encrypted key when it's digital rights management (DRM) 
    ''' protected.
    ''' </summary>
    ''' <returns>A string containing the record's encrypted key.</returns>
    Property ProtectedKey() As String

    ''' <summary>
    ''' An integer value reflecting the record's additional attributes.
    ''' </summary>
    ''' <returns>An integer representing the record's additional attributes.</returns>
    Property Attributes() As Integer

    ''' <summary>
    ''' The source or copyright holder of this record.
    ''' </summary>
    ''' <returns>A string containing the record's source.</returns>
    Property Publisher() As String

    ''' <summary>
    ''' The publisher of the original source material.
    ''' </summary>
    ''' <returns>A string containing the original's publisher.</returns>
    Property Source() As String

    ''' <summary>
    ''' A link to the online version of the original material.
    ''' </summary>
    ''' <returns>A string containing the original online material's URL.</returns>
    Property SourceUrl() As String

    ''' <summary>
    ''' A copyright notice for this record.
    ''' </summary>
    ''' <returns>A string containing the copyright notice.</returns>
    Property CopyrightNotice() As String

    ''' <summary>
    ''' An integer value representing the intended audience of this record.
    ''' </summary>
    ''' <returns>An integer representing the value of the intended audience.</returns>
    Property IntendedAudienceValue() As Integer


    ''' <summary>
    ''' An integer value representing the rating of this record.
    ''' </summary>
    ''' <returns>An integer value representing the rating of this record.</returns>
    Property AudienceRatingID() As Integer

    ''' <summary>
    ''' An integer value representing the permission value.
    ''' </summary>
    ''' <returns>An integer value representing the permission value. E.g. Premium, Standard, Free.</returns>
    Property PermissionValue() As Integer

    ''' <summary>
    ''' An integer value representing the global ID.
    ''' </summary>
    ''' <returns>An integer value representing the global ID.</returns>
    Property GlobalID() As Integer

    ''' <summary>
    ''' A boolean value representing if the record can be exported or not.
    ''' </summary>
    ''' <returns>A boolean value representing if the record can be exported or not.</returns>
    Property IsExportable() As Boolean

    ''' <summary>
    ''' A value that represents an object type
    ''' </summary>
    ''' <returns>A value that represents an object type</returns>
    Property Package_Type() As ClkPackage.ObjectType

    ''' <summary>
    ''' An integer value representing the Home ID.
    ''' </summary>
    ''' <returns>An integer value representing the Home ID.</returns>
    Property HomeID() As Integer

    ''' <summary>
    ''' An integer value representing the Home status.
    ''' </summary>
    ''' <returns>An integer value representing the Home status.</returns>
    Property HomeStatus() As Integer

    ''' <summary>
    ''' A string representing the Home direct logn URL.
    ''' </summary>
    ''' <returns>A string representing the Home direct logn URL.</returns>
    Property HomeDirectLink() As String

    ''' <summary>
    ''' A string representing the Home HTML logn URL.
    ''' </summary>
    ''' <returns>A string representing the Home HTML logn URL</returns>
    Property HomeHtmlLink() As String

    ''' <summary>
    ''' An integer value representing the series.
    ''' </summary>
    ''' <returns>An integer value representing the series.</returns>
    Property SeriesID() As Integer

    ''' <summary>
    ''' A string representing the video cover image URL.
    ''' </summary>
    ''' <returns>A string representing the video cover image URL.</returns>
    Property CoverImageFileName() As String

    ''' <summary>
    ''' A datetime representing the broadcast date.
    ''' </summary>
    ''' <returns>If the record is a video and has broadcast, return a datetime value. Otherwise, return nothing.</returns>
    Property DateBroadcast() As DateTime?
End Interface
