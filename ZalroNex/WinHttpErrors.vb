''' <summary>
''' The constants are the numeric codes WinHTTP reports. GetErrorMessage matches on these
''' values, so changing a value breaks the lookup for that code.
''' </summary>
Public Class WinHttpErrors
    '
    ' MessageId: ERROR_WINHTTP_AUTO_PROXY_SERVICE_ERROR
    '
    ' MessageText:
    '
    '  An error occurred with the Web Proxy Auto-Discovery (WPAD) service.
    '
    Public Const ERROR_WINHTTP_AUTO_PROXY_SERVICE_ERROR As Integer = 12178

    '
    ' MessageId: ERROR_WINHTTP_AUTODETECTION_FAILED
    '
    ' MessageText:
    '
    '  WinHTTP was unable to discover the URL of the Proxy Auto-Configuration (PAC) file.
    '
    Public Const ERROR_WINHTTP_AUTODETECTION_FAILED As Integer = 12180

    '
    ' MessageId: ERROR_WINHTTP_BAD_AUTO_PROXY_SCRIPT
    '
    ' MessageText:
    '
    '  An error occurred while executing the script code in the Proxy Auto-Configuration (PAC) file.
    '
    Public Const ERROR_WINHTTP_BAD_AUTO_PROXY_SCRIPT As Integer = 12166

    '
    ' MessageId: ERROR_WINHTTP_CANNOT_CALL_AFTER_OPEN
    '
    ' MessageText:
    '
    '  The requested operation cannot be carried out because the request handle has already been sent.
    '
    Public Const ERROR_WINHTTP_CANNOT_CALL_AFTER_OPEN As Integer = 12103

    '
    ' MessageId: ERROR_WINHTTP_CANNOT_CALL_AFTER_SEND
    '
    ' MessageText:
    '
    '  The requested operation cannot be carried out because the request handle has already been sent.
    '
    Public Const ERROR_WINHTTP_CANNOT_CALL_AFTER_SEND As Integer = 12102

    '
    ' MessageId: ERROR_WINHTTP_CANNOT_CALL_BEFORE_OPEN
    '
    ' MessageText:
    '
    '  The requested operation cannot be carried out because the request handle has not been opened.
    '
    Public Const ERROR_WINHTTP_CANNOT_CALL_BEFORE_OPEN As Integer = 12100

    '
    ' MessageId: ERROR_WINHTTP_CANNOT_CALL_BEFORE_SEND
    '
    ' MessageText:
    '
    '  The requested operation cannot be carried out because the request has been sent.
    '
    Public Const ERROR_WINHTTP_CANNOT_CALL_BEFORE_SEND As Integer = 12101

    '
    ' MessageId: ERROR_WINHTTP_CANNOT_CONNECT
    '
    ' MessageText:
    '
    '  The attempt to connect to the server failed.
    '
    Public Const ERROR_WINHTTP_CANNOT_CONNECT As Integer = 12029

    '
    ' MessageId: ERROR_WINHTTP_CHUNKED_ENCODING_HEADER_SIZE_OVERFLOW
    '
    ' MessageText:
    '
    '  An overflow condition is encountered in the course of parsing chunked encoding.
    '
    Public Const ERROR_WINHTTP_CHUNKED_ENCODING_HEADER_SIZE_OVERFLOW As Integer = 12183

    '
    ' MessageId: ERROR_WINHTTP_CLIENT_AUTH_CERT_NEEDED
    '
    ' MessageText:
    '
    '  The server requires a client authentication certificate to be presented to it for authentication.
    '
    Public Const ERROR_WINHTTP_CLIENT_AUTH_CERT_NEEDED As Integer = 12044

    '
    ' MessageId: ERROR_WINHTTP_CONNECTION_ERROR
    '
    ' MessageText:
    '
    '  The connection with the server has been terminated.
    '
    Public Const ERROR_WINHTTP_CONNECTION_ERROR As Integer = 12030

    '
    ' MessageId: ERROR_WINHTTP_HEADER_COUNT_EXCEEDED
    '
    ' MessageText:
    '
    '  A larger number of headers were present in a response than WinHTTP could receive.
    '
    Public Const ERROR_WINHTTP_HEADER_COUNT_EXCEEDED As Integer = 12181

    '
    ' MessageId: ERROR_WINHTTP_HEADER_NOT_FOUND
    '
    ' MessageText:
    '
    '  The requested header cannot be located.
    '
    Public Const ERROR_WINHTTP_HEADER_NOT_FOUND As Integer = 12150

    '
    ' MessageId: ERROR_WINHTTP_HEADER_SIZE_OVERFLOW
    '
    ' MessageText:
    '
    '  The size of headers received is greater than the receive limit for the request handle.
    '
    Public Const ERROR_WINHTTP_HEADER_SIZE_OVERFLOW As Integer = 12182

    '
    ' MessageId: ERROR_WINHTTP_INCORRECT_HANDLE_STATE
    '
    ' MessageText:
    '
    '  The requested operation cannot be carried out because the handle supplied is not in the correct state.
    '
    Public Const ERROR_WINHTTP_INCORRECT_HANDLE_STATE As Integer = 12019

    '
    ' MessageId: ERROR_WINHTTP_INCORRECT_HANDLE_TYPE
    '
    ' MessageText:
    '
    '  The type of handle supplied is incorrect for this operation.
    '
    Public Const ERROR_WINHTTP_INCORRECT_HANDLE_TYPE As Integer = 12018

    '
    ' MessageId: ERROR_WINHTTP_INTERNAL_ERROR
    '
    ' MessageText:
    '
    '  An internal error has occurred.
    '
    Public Const ERROR_WINHTTP_INTERNAL_ERROR As Integer = 12004

    '
    ' MessageId: ERROR_WINHTTP_INVALID_OPTION
    '
    ' MessageText:
    '
    '  A request to WinHttpQueryOption or WinHttpSetOption specified an invalid option value.
    '
    Public Const ERROR_WINHTTP_INVALID_OPTION As Integer = 12009

    '
    ' MessageId: ERROR_WINHTTP_INVALID_SERVER_RESPONSE
    '
    ' MessageText:
    '
    '  The server response could not be parsed.
    '
    Public Const ERROR_WINHTTP_INVALID_SERVER_RESPONSE As Integer = 12152

    '
    ' MessageId: ERROR_WINHTTP_INVALID_URL
    '
    ' MessageText:
    '
    '  The URL is not valid.
    '
    Public Const ERROR_WINHTTP_INVALID_URL As Integer = 12005

    '
    ' MessageId: ERROR_WINHTTP_LOGIN_FAILURE
    '
    ' MessageText:
    '
    '  The login attempt failed. When this error is encountered, the request handle should be closed with WinHttpCloseHandle. A new request handle must be created before retrying the function that originally produced this error.
    '
    Public Const ERROR_WINHTTP_LOGIN_FAILURE As Integer = 12015

    '
    ' MessageId: ERROR_WINHTTP_NAME_NOT_RESOLVED
    '
    ' MessageText:
    '
    '  The server name cannot be resolved.
    '
    Public Const ERROR_WINHTTP_NAME_NOT_RESOLVED As Integer = 12007

    '
    ' MessageId: ERROR_WINHTTP_OPERATION_CANCELLED
    '
    ' MessageText:
    '
    '  The operation was canceled, usually because the handle on which the request was operating was closed before the operation completed.
    '
    Public Const ERROR_WINHTTP_OPERATION_CANCELLED As Integer = 12017

    '
    ' MessageId: ERROR_WINHTTP_OPTION_NOT_SETTABLE
    '
    ' MessageText:
    '
    '  The requested option cannot be set, only queried.
    '
    Public Const ERROR_WINHTTP_OPTION_NOT_SETTABLE As Integer = 12011

    '
    ' MessageId: ERROR_WINHTTP_REDIRECT_FAILED
    '
    ' MessageText:
    '
    '  The redirection failed because either the scheme changed or all attempts made to redirect failed (default is five attempts).
    '
    Public Const ERROR_WINHTTP_REDIRECT_FAILED As Integer = 12156

    '
    ' MessageId: ERROR_WINHTTP_RESEND_REQUEST
    '
    ' MessageText:
    '
    '  The WinHTTP function failed. The desired function can be retried on the same request handle.
    '
    Public Const ERROR_WINHTTP_RESEND_REQUEST As Integer = 12032

    '
    ' MessageId: ERROR_WINHTTP_RESPONSE_DRAIN_OVERFLOW
    '
    ' MessageText:
    '
    '  An incoming response exceeds an internal WinHTTP size limit.
    '
    Public Const ERROR_WINHTTP_RESPONSE_DRAIN_OVERFLOW As Integer = 12184

    '
    ' MessageId: ERROR_WINHTTP_SCRIPT_EXECUTION_ERROR
    '
    ' MessageText:
    '
    '  An error was encountered while executing a script.
    '
    Public Const ERROR_WINHTTP_SCRIPT_EXECUTION_ERROR As Integer = 12177

    '
    ' MessageId: ERROR_WINHTTP_SECURE_CERT_CN_INVALID
    '
    ' MessageText:
    '
    '  A security error occurred. This is usually because a problem was encountered with the server's security certificate. The returned CERT_E_CN_NO_MATCH error indicates that the certificate's CN name does not match the passed value An error occurred having to do with a secure channel.
    '
    Public Const ERROR_WINHTTP_SECURE_CERT_CN_INVALID As Integer = 12038

    '
    ' MessageId: ERROR_WINHTTP_SECURE_CERT_DATE_INVALID
    '
    ' MessageText:
    '
    '  A required certificate is not within its validity period when verifying against the current system clock or the time stamp in the signed file. This error is also returned if the validity periods of the certification chain do not nest correctly. In both cases, the CERT_E_EXPIRED or the CERT_E_VALIDITYPERIODNESTING error was returned.
    '
    Public Const ERROR_WINHTTP_SECURE_CERT_DATE_INVALID As Integer = 12037

    '
    ' MessageId: ERROR_WINHTTP_SECURE_CERT_REV_FAILED
    '
    ' MessageText:
    '
    '  Revocation checking could not be performed on the certificate because the revocation server was offline (equivalent to CRYPT_E_REVOCATION_OFFLINE).
    '
    Public Const ERROR_WINHTTP_SECURE_CERT_REV_FAILED As Integer = 12057

    '
    ' MessageId: ERROR_WINHTTP_SECURE_CERT_REVOKED
    '
    ' MessageText:
    '
    '  A certificate has been revoked (equivalent to CRYPT_E_REVOKED).
    '
    Public Const ERROR_WINHTTP_SECURE_CERT_REVOKED As Integer = 12170

    '
    ' MessageId: ERROR_WINHTTP_SECURE_CERT_WRONG_USAGE
    '
    ' MessageText:
    '
    '  The application is trying to use a certificate for a purpose that is not allowed by the certificate's Enhanced Key Usage (EKU) (equivalent to CERT_E_WRONG_USAGE).
    '
    Public Const ERROR_WINHTTP_SECURE_CERT_WRONG_USAGE As Integer = 12179

    '
    ' MessageId: ERROR_WINHTTP_SECURE_CHANNEL_ERROR
    '
    ' MessageText:
    '
    '  An error occurred having to do with a secure channel.
    '
    Public Const ERROR_WINHTTP_SECURE_CHANNEL_ERROR As Integer = 12157

    '
    ' MessageId: ERROR_WINHTTP_SECURE_FAILURE
    '
    ' MessageText:
    '
    '  One or more errors were found in the Secure Sockets Layer (SSL) certificate sent by the server. To determine what type of error was encountered, check for a WINHTTP_CALLBACK_STATUS_SECURE_FAILURE notification in a status callback function. For more information, see WINHTTP_STATUS_CALLBACK.
    '
    Public Const ERROR_WINHTTP_SECURE_FAILURE As Integer = 12175

    '
    ' MessageId: ERROR_WINHTTP_SECURE_INVALID_CA
    '
    ' MessageText:
    '
    '  The function is unfamiliar with the Certificate Authority (CA) that generated the server's certificate (equivalent to CERT_E_UNTRUSTEDROOT).
    '
    Public Const ERROR_WINHTTP_SECURE_INVALID_CA As Integer = 12045

    '
    ' MessageId: ERROR_WINHTTP_SECURE_INVALID_CERT
    '
    ' MessageText:
    '
    '  The SSL certificate is invalid.
    '
    Public Const ERROR_WINHTTP_SECURE_INVALID_CERT As Integer = 12169

    '
    ' MessageId: ERROR_WINHTTP_SHUTDOWN
    '
    ' MessageText:
    '
    '  The WinHTTP function support is being shut down or unloaded.
    '
    Public Const ERROR_WINHTTP_SHUTDOWN As Integer = 12012

    '
    ' MessageId: ERROR_WINHTTP_TIMEOUT
    '
    ' MessageText:
    '
    '  The request has timed out.
    '
    Public Const ERROR_WINHTTP_TIMEOUT As Integer = 12002

    '
    ' MessageId: ERROR_WINHTTP_UNABLE_TO_DOWNLOAD_SCRIPT
    '
    ' MessageText:
    '
    '  The PAC file cannot be downloaded. For example, the server referenced by the PAC URL may not have been reachable, or the server returned a 404 NOT FOUND response.
    '
    Public Const ERROR_WINHTTP_UNABLE_TO_DOWNLOAD_SCRIPT As Integer = 12167

    '
    ' MessageId: ERROR_WINHTTP_UNHANDLED_SCRIPT_TYPE
    '
    ' MessageText:
    '
    '  The script type is not supported.
    '
    Public Const ERROR_WINHTTP_UNHANDLED_SCRIPT_TYPE As Integer = 12176

    '
    ' MessageId: ERROR_WINHTTP_UNRECOGNIZED_SCHEME
    '
    ' MessageText:
    '
    '  The URL specified a scheme other than "http:" or "https:".
    '
    Public Const ERROR_WINHTTP_UNRECOGNIZED_SCHEME As Integer = 12006


    ''' <summary>
    ''' Turns a WinHTTP error code into text. Any code not listed, including 0 and negative
    ''' values, returns "(unknown error)", so the result is never Nothing.
    ''' </summary>
    Public Shared Function GetErrorMessage(errorCode As Integer) As String
        ' This initial value is always overwritten, because Case Else covers every unlisted
        ' code.
        Dim errorMsg As String = Nothing

        ' Select Case runs only the first matching case. All constants are distinct, so order
        ' does not matter now, but a new constant that reused a value would be shadowed by the
        ' earlier case.
        Select Case errorCode
            Case ERROR_WINHTTP_AUTO_PROXY_SERVICE_ERROR
                ' Texts are returned as they stand, with no code number added. Most start in
                ' lower case, while the invalid-certificate case and the cases from
                ' ERROR_WINHTTP_SHUTDOWN on start with a capital, so callers that join them to
                ' other text should expect both forms.
                errorMsg = "proxy for the specified URL cannot be located."

            Case ERROR_WINHTTP_AUTODETECTION_FAILED
                errorMsg = "unable to discover the URL of the Proxy Auto-Configuration (PAC) file."

            Case ERROR_WINHTTP_BAD_AUTO_PROXY_SCRIPT
                errorMsg = "an error occurred while executing the script code in the Proxy Auto-Configuration (PAC) file."

            Case ERROR_WINHTTP_CANNOT_CALL_AFTER_OPEN
                errorMsg = "a specified option cannot be requested after the Open method has been called."

            Case ERROR_WINHTTP_CANNOT_CALL_AFTER_SEND
                errorMsg = "a requested operation cannot be performed after calling the Send method."

            Case ERROR_WINHTTP_CANNOT_CALL_BEFORE_OPEN
                errorMsg = "a requested operation cannot be performed before calling the Open method."

            Case ERROR_WINHTTP_CANNOT_CALL_BEFORE_SEND
                errorMsg = "a requested operation cannot be performed before calling the Send method."

            Case ERROR_WINHTTP_CANNOT_CONNECT
                errorMsg = "connection to the server failed."

            Case ERROR_WINHTTP_CHUNKED_ENCODING_HEADER_SIZE_OVERFLOW
                errorMsg = "an overflow condition is encountered in the course of parsing chunked encoding."

            Case ERROR_WINHTTP_CLIENT_AUTH_CERT_NEEDED
                errorMsg = "the server requests client authentication."

            Case ERROR_WINHTTP_CONNECTION_ERROR
                errorMsg = "connection with the server has been reset or terminated, or an incompatible SSL protocol was encountered. For example, WinHTTP version 5.1 does not support SSL2 unless the client specifically enables it."

            Case ERROR_WINHTTP_HEADER_COUNT_EXCEEDED
                errorMsg = "a larger number of headers were present in a response than WinHTTP could receive."

            Case ERROR_WINHTTP_HEADER_NOT_FOUND
                errorMsg = "requested header cannot be located."

            Case ERROR_WINHTTP_HEADER_SIZE_OVERFLOW
                errorMsg = "the size of headers received exceeds the limit for the request handle."

            Case ERROR_WINHTTP_INCORRECT_HANDLE_STATE
                errorMsg = "requested operation cannot be carried out because the handle supplied is not in the correct state."

            Case ERROR_WINHTTP_INCORRECT_HANDLE_TYPE
                errorMsg = "type of handle supplied is incorrect for this operation."

            Case ERROR_WINHTTP_INTERNAL_ERROR
                errorMsg = "an internal error has occurred."

            Case ERROR_WINHTTP_INVALID_OPTION
                errorMsg = "a request to WinHttpQueryOption or WinHttpSetOption specified an invalid option value."

            Case ERROR_WINHTTP_INVALID_SERVER_RESPONSE
                errorMsg = "server response cannot be parsed."

            Case ERROR_WINHTTP_INVALID_URL
                errorMsg = "URL is not valid."

            Case ERROR_WINHTTP_LOGIN_FAILURE
                ' Unlike ERROR_WINHTTP_RESEND_REQUEST below, this text tells the reader that
                ' the request handle must be replaced before retrying.
                errorMsg = "login attempt failed. When this error is encountered, the request handle should be closed with WinHttpCloseHandle. A new request handle must be created before retrying the function that originally produced this error."

            Case ERROR_WINHTTP_NAME_NOT_RESOLVED
                errorMsg = "server name cannot be resolved."

            Case ERROR_WINHTTP_OPERATION_CANCELLED
                errorMsg = "operation was canceled, usually because the handle on which the request was operating was closed before the operation completed."

            Case ERROR_WINHTTP_OPTION_NOT_SETTABLE
                errorMsg = "requested option cannot be set, only queried."

            Case ERROR_WINHTTP_REDIRECT_FAILED
                errorMsg = "redirection failed because either the scheme changed or all attempts made to redirect failed (default is five attempts)."

            Case ERROR_WINHTTP_RESEND_REQUEST
                ' Of the listed codes, this is the only one whose text says that a retry on
                ' the same handle is allowed.
                errorMsg = "WinHTTP function failed. The desired function can be retried on the same request handle."

            Case ERROR_WINHTTP_RESPONSE_DRAIN_OVERFLOW
                errorMsg = "an incoming response exceeds an internal WinHTTP size limit."

            Case ERROR_WINHTTP_SCRIPT_EXECUTION_ERROR
                errorMsg = "an error was encountered while executing a script."

            Case ERROR_WINHTTP_SECURE_CERT_CN_INVALID
                errorMsg = "a certificate CN name does not match the passed value (equivalent to a CERT_E_CN_NO_MATCH error)."

            Case ERROR_WINHTTP_SECURE_CERT_DATE_INVALID
                errorMsg = "a required certificate is not within its validity period when verifying against the current system clock or the timestamp in the signed file, or that the validity periods of the certification chain do not nest correctly (equivalent to a CERT_E_EXPIRED or a CERT_E_VALIDITYPERIODNESTING error)."

            Case ERROR_WINHTTP_SECURE_CERT_REV_FAILED
                errorMsg = "revocation cannot be checked because the revocation server was offline (equivalent to CRYPT_E_REVOCATION_OFFLINE)."

            Case ERROR_WINHTTP_SECURE_CERT_REVOKED
                errorMsg = "a certificate has been revoked (equivalent to CRYPT_E_REVOKED)."

            Case ERROR_WINHTTP_SECURE_CERT_WRONG_USAGE
                errorMsg = "a certificate is not valid for the requested usage (equivalent to CERT_E_WRONG_USAGE)."

            Case ERROR_WINHTTP_SECURE_CHANNEL_ERROR
                ' Doubled quotes are the Visual Basic escape for one quote character, so the
                ' text contains "SEC_E_" with single quotes.
                errorMsg = "an error occurred having to do with a secure channel (equivalent to error codes that begin with ""SEC_E_"" and ""SEC_I_"" listed in the ""winerror.h"" header file)."

            Case ERROR_WINHTTP_SECURE_FAILURE
                errorMsg = "one or more errors were found in the Secure Sockets Layer (SSL) certificate sent by the server. To determine what type of error was encountered, check for a WINHTTP_CALLBACK_STATUS_SECURE_FAILURE notification in a status callback function. For more information, see WINHTTP_STATUS_CALLBACK."

            Case ERROR_WINHTTP_SECURE_INVALID_CA
                errorMsg = "a certificate chain was processed, but terminated in a root certificate that is not trusted by the trust provider (equivalent to CERT_E_UNTRUSTEDROOT)."

            Case ERROR_WINHTTP_SECURE_INVALID_CERT
                errorMsg = "Indicates that a certificate is invalid (equivalent to errors such as CERT_E_ROLE, CERT_E_PATHLENCONST, CERT_E_CRITICAL, CERT_E_PURPOSE, CERT_E_ISSUERCHAINING, CERT_E_MALFORMED and CERT_E_CHAINING)."

            Case ERROR_WINHTTP_SHUTDOWN
                errorMsg = "The WinHTTP function support is being shut down or unloaded."

            Case ERROR_WINHTTP_TIMEOUT
                errorMsg = "The request has timed out."

            Case ERROR_WINHTTP_UNABLE_TO_DOWNLOAD_SCRIPT
                errorMsg = "The PAC file cannot be downloaded. For example, the server referenced by the PAC URL may not have been reachable, or the server returned a 404 NOT FOUND response."

            Case ERROR_WINHTTP_UNHANDLED_SCRIPT_TYPE
                errorMsg = "The script type is not supported."

            Case ERROR_WINHTTP_UNRECOGNIZED_SCHEME
                ' The doubled quotes likewise produce "http:" and "https:" in the returned
                ' text. Unlike most other texts, this one has no closing period.
                errorMsg = "The URL specified a scheme other than ""http:"" or ""https:"""

            Case Else
                ' Callers can tell an unmapped code from a mapped one only by comparing
                ' against this exact literal.
                errorMsg = "(unknown error)"
        End Select

        Return errorMsg
    End Function

End Class
