Imports System.ServiceProcess
Imports System.ServiceProcess.ServiceController
Imports System.Management
Imports System.Security.Principal


''' <summary>
''' Creates and deletes Windows file shares through the WMI Win32_Share class, then grants Everyone
''' an ACE on newly created shares. Failed attempts are handed to the inherited RunAs when the
''' caller allows it.
''' </summary>
Friend Class NetworkShareHelper
    Inherits ElvaRia.Components.MediaEditor.ServiceHelper

    ''' <summary>
    ''' Holds the tryRunAs flag of the most recent public CreateShare call so SetupSharePermission
    ''' can decide whether to show its warning box; being Shared, each call overwrites it.
    ''' </summary>
    Private Shared blTryRunAs As Boolean = False

    ''' <summary>
    ''' Tries the create in-process first. Only a return of 2, with tryRunAs set and MayUnderUAC
    ''' true, reissues the request as -createShare/-sharePath arguments through RunAs, and RunAs's
    ''' result is returned instead.
    ''' </summary>
    Public Shared Function CreateShare(tryRunAs As Boolean, shareName As String, sharePath As String) As Integer
        blTryRunAs = tryRunAs
        ' Trim strips backslashes from both ends, e.g. "C:\Data\" becomes "C:\Data" and "C:\"
        ' becomes "C:".
        Dim ret As Integer = CreateShare(shareName, sharePath.Trim(New Char() {"\"c}))

        If ret = 2 AndAlso tryRunAs AndAlso MayUnderUAC() Then
            Return RunAs(String.Format("""-createShare:{0}"" ""-sharePath:{1}""", shareName, sharePath.Trim(New Char() {"\"c})))
        Else
            Return ret
        End If
    End Function

    ''' <summary>
    ''' Deletes only a share that is found by name, so a missing share returns 0. A return of 2 can
    ''' be rerun through RunAs as -deleteShare under the same conditions as CreateShare.
    ''' </summary>
    Public Shared Function DeleteShare(tryRunAs As Boolean, shareName As String) As Integer

        Dim ret As Integer = 0

        Dim exists As Boolean = False
        ' If the WMI lookup throws, exists stays False and the method returns 0 without attempting
        ' a delete.
        Try
            exists = ShareExists(shareName)
        Catch
        End Try

        If exists Then
            ret = DeleteShare(shareName)
            If ret = 2 AndAlso tryRunAs AndAlso MayUnderUAC() Then
                Return RunAs(String.Format("""-deleteShare:{0}""", shareName))
            End If
        End If

        Return ret
    End Function
    ''' <summary>
    ''' Normalises the path handed to Win32_Share.Create. A bare drive gets its root slash back
    ''' ("C:" gives "C:\"). UNC paths only lose trailing slashes. Other paths collapse doubled
    ''' backslashes and drop trailing ones, e.g. "D:\\a\\b\" gives "D:\a\b".
    ''' </summary>
    Private Shared Function FormatSharePath(sharePath As String) As String
        Dim formattedPath As String = ""

        If sharePath.TrimEnd(New Char() {"\"c}).Length = 2 Then
            formattedPath = sharePath & "\"
        ElseIf sharePath.StartsWith("\\") Then
            formattedPath = sharePath.TrimEnd(New Char() {"\"c})
        Else
            Dim ft1 As String = sharePath.Replace("\\", "\")
            formattedPath = ft1.TrimEnd(New Char() {"\"c})
        End If

        Return formattedPath
    End Function

    ''' <summary>
    ''' Walks every share in the local root\CIMV2 namespace. Names are compared ignoring case, so
    ''' "data$" matches "DATA$". WMI errors propagate to the caller.
    ''' </summary>
    Private Shared Function ShareExists(shareName As String) As Boolean
        Dim searcher As New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_Share")
        For Each queryObj As ManagementObject In searcher.Get()
            Dim name As String = CStr(queryObj("Name"))
            If [String].Compare(shareName, name, True) = 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Shared Function CreateShare(shareName As String, sharePath As String) As Integer

        Dim mc As New ManagementClass("Win32_Share")

        'Use ManagementClass to obtain the method's input parameters
        Dim inParams As ManagementBaseObject = mc.GetMethodParameters("Create")
        ' Fill in the input parameters as desired

        inParams("Path") = FormatSharePath(sharePath)
        inParams("Name") = shareName.Trim()
        inParams("Type") = 0
        inParams("Description") = "ElvaRia Publisher"
        ' Execute the Create method of the Win32_Share class
        Dim outParams As ManagementBaseObject = mc.InvokeMethod("Create", inParams, Nothing)
        ' Display the results
        Dim ret As Integer = 0

        ' If ReturnValue cannot be parsed, TryParse sets ret to 0, which the code below treats as
        ' success.
        Integer.TryParse(CStr(outParams("ReturnValue")), ret)
        If ret <> 0 Then
            ' Code 22 gets a message naming the duplicate share. Code 2 shows no box, leaving the
            ' public overload free to retry through RunAs. Any other non-zero code shows the
            ' number.
            If ret = 22 Then
                MsgBox(String.Format("There is already a network share named '{0}' on this computer.{1}{1}Please remove this existing network share from this computer and try again.", shareName, vbCrLf), MsgBoxStyle.Exclamation, "ElvaRia Publisher")
            Else
                If ret <> 2 Then
                    MsgBox(String.Format("Could not create network share.{0}{0}Error code: {1}.", vbCrLf, ret), MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                End If
            End If
        End If

        ' Permissions are applied only to a share this call created. Their result is not folded
        ' into ret, so a permission failure still returns 0.
        If ret = 0 Then
            SetupSharePermission(shareName, sharePath)
        End If

        Return ret
    End Function

    Private Shared Function DeleteShare(shareName As String) As Integer

        ' Binds directly to the share instance by its Name key, with shareName placed inside
        ' single quotes in the object path.
        Dim mo As New ManagementObject("root\CIMV2", [String].Format("Win32_Share.Name='{0}'", shareName), Nothing)
        Dim outParams As ManagementBaseObject = mo.InvokeMethod("Delete", Nothing, Nothing)
        Dim ret As Integer = 0

        Integer.TryParse(CStr(outParams("ReturnValue")), ret)

        Return ret
    End Function

    ''' <summary>
    ''' Builds a chain of WMI objects (trustee for Everyone, then an ACE holding it, then a
    ''' descriptor whose DACL holds that ACE) and applies it with SetShareInfo. Any exception
    ''' returns -1.
    ''' </summary>
    Private Shared Function SetupSharePermission(shareName As String, sharePath As String) As Integer

        Dim ret As Integer
        Try
            'Create Account under the namespace of "Win32_Trustee".
            Dim everyoneSid As SecurityIdentifier = DirectCast(New NTAccount([String].Empty, "Everyone").Translate(GetType(SecurityIdentifier)), SecurityIdentifier)
            Dim sid(everyoneSid.BinaryLength - 1) As Byte
            everyoneSid.GetBinaryForm(sid, 0)

            Dim trustee As New ManagementClass(New ManagementPath("Win32_Trustee"), Nothing)
            trustee("Domain") = [String].Empty
            trustee("Name") = "Everyone"
            trustee("SID") = sid

            'Create Instance for the above account under the namespace of "Win32_Ace".
            Dim ace As New ManagementClass(New ManagementPath("Win32_Ace"), Nothing)
            ace("AccessMask") = 2032127
            ace("AceFlags") = 3
            ace("AceType") = 0
            ace("Trustee") = trustee

            'Create Instance for the above security under the namespace of "Win32_SecurityDescriptor".
            Dim securityDescriptor As New ManagementClass(New ManagementPath("Win32_SecurityDescriptor"), Nothing)
            securityDescriptor("ControlFlags") = 4
            ' The DACL is a one-element array holding the single ACE built above.
            securityDescriptor("DACL") = New Object(0) {ace}

            ' The share is addressed through the host's DNS name, giving paths like
            ' "\\host\root\cimv2:Win32_Share.Name='x'".
            Dim n As String = [String].Format("\\{0}\root\cimv2", System.Net.Dns.GetHostName)

            Dim sharedescription As String = "ElvaRia Publisher"

            ' Only these two exact share names get their own description; every other share keeps
            ' the generic one.
            If shareName = "ElvaRia$" Then
                sharedescription = "ElvaRia database share folder"
            ElseIf shareName = "ElvaRiaData$" Then
                sharedescription = "ElvaRia binary data share folder"
            End If

            ' Use the SetShareInfo method under the Win32_Share class.
            Dim exShare As New ManagementObject([String].Format("{0}:Win32_Share.Name='{1}'", n, shareName))
            ' The arguments are passed positionally in SetShareInfo's order: the Int32.MaxValue
            ' limit, the description, then the security descriptor.
            ret = CInt(exShare.InvokeMethod("SetShareInfo", New Object() {Int32.MaxValue, sharedescription, securityDescriptor}))
        Catch ex As Exception
            ' The warning box appears only when the latest public CreateShare call passed tryRunAs
            ' False.
            If Not blTryRunAs Then
                MsgBox(String.Format("ElvaRia Publisher was unable to setup the share permission to allow ElvaRia Publisher to access.{0}{0}Please set it up manually.{0}{0}Shared folder:{1}", vbCrLf, sharePath), MsgBoxStyle.Exclamation, "ElvaRia Publisher")
            End If
            Return -1
        End Try

        Return ret

    End Function


End Class
