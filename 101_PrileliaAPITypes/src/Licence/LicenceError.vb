' Integer error codes for the licensing layer, plus a holder that pairs one code with its message
' text. The codes are grouped by hundreds: 9001 to 9022 cover data, key, cryptographic, parsing,
' conversion, argument and product faults; 9100 to 9107 cover web service, HTTP and SSL; 9200 to
' 9225 cover licence files, network certificates and semaphores, file and registry I/O and
' permissions; 9300 to 9302 cover system time and virtual machines; 9400 to 9405 cover platform
' and library faults; 9501 to 9504 cover terminal services, demo and registration checks.
' ERROR_NONE, at zero, is the only code outside these ranges.
Namespace Licence
''' <summary>
''' Holds a code and its text side by side. Nothing here checks that ErrorNumber matches one of the
''' constants, so any integer can be stored.
''' </summary>
Public Class LicenceError

#Region "Constants"

    ''' <summary>
    ''' Zero sits apart from every failure code, all of which start at 9001, so one comparison with
    ''' ERROR_NONE separates it from any failure.
    ''' </summary>
    Public Const ERROR_NONE As Integer = 0
    Public Const ERROR_INVALID_DATA As Integer = 9001
    Public Const ERROR_INVALID_SERVER_KEY As Integer = 9002
    Public Const ERROR_INVALID_CLIENT_KEY As Integer = 9003
    Public Const ERROR_DECRYPTION_FAILED As Integer = 9004
    Public Const ERROR_VERIFICATION_FAILED As Integer = 9005
    Public Const ERROR_ENCRYPTION_FAILED As Integer = 9006
    Public Const ERROR_SIGNING_FAILED As Integer = 9007
    Public Const ERROR_SESSION_VERIFICATION_FAILED As Integer = 9008
    Public Const ERROR_INSTALLATIONID_REQUIRED As Integer = 9009
    Public Const ERROR_TRIGGER_CODE_INVALID As Integer = 9010
    Public Const ERROR_TRIGGER_CODE_EVENT_DATA_INVALID As Integer = 9011
    Public Const ERROR_INVALID_LICENSE_TYPE As Integer = 9012
    Public Const ERROR_XML_PARSER_FAILED As Integer = 9013
    Public Const ERROR_XML_NODE_MISSING As Integer = 9014
    Public Const ERROR_INVALID_ARGUMENTS As Integer = 9015
    Public Const ERROR_CONTEXT_INVALID As Integer = 9016
    Public Const ERROR_STRING_CONVERSION_FAILED As Integer = 9017
    Public Const ERROR_DATETIME_CONVERSION_FAILED As Integer = 9018
    Public Const ERROR_PLUS_EVALUATION_WARNING As Integer = 9019
    Public Const ERROR_PLUS_EVALUATION_INVALID As Integer = 9020
    Public Const ERROR_INVALID_PRODUCTID As Integer = 9021
    Public Const ERROR_INVALID_PRODUCTOPTIONID As Integer = 9022

    ''' <summary>
    ''' Web service and network codes start at 9100, leaving 9023 to 9099 unused, so a code's
    ''' hundred identifies its group.
    ''' </summary>
    Public Const ERROR_WEBSERVICE_INVALID_CONFIGURATION As Integer = 9100
    Public Const ERROR_WEBSERVICE_CALL_FAILED As Integer = 9101
    Public Const ERROR_WEBSERVICE_RETURNED_FAILURE As Integer = 9102
    Public Const ERROR_REQUIRED_SERVER_VALIDATION_FAILED As Integer = 9103
    Public Const ERROR_HTTP_INITIALIZATION_FAILED As Integer = 9104
    Public Const ERROR_HTTP_CONNECTION_FAILED As Integer = 9105
    Public Const ERROR_HTTP_COULD_NOT_RESOLVE_HOST As Integer = 9106
    Public Const ERROR_SSL_FAILED As Integer = 9107

    Public Const ERROR_COULD_NOT_LOAD_LICENSE As Integer = 9200
    Public Const ERROR_COULD_NOT_SAVE_LICENSE As Integer = 9201
    Public Const ERROR_LICENSE_NOT_EFFECTIVE_YET As Integer = 9202
    Public Const ERROR_LICENSE_EXPIRED As Integer = 9203
    Public Const ERROR_LICENSE_ALIAS_VALIDATION_FAILED As Integer = 9204
    Public Const ERROR_LICENSE_ALIAS_VALIDATION_TIME_MISMATCH As Integer = 9205
    Public Const ERROR_COULD_NOT_SAVE_NETWORK_CERTIFICATE As Integer = 9206
    Public Const ERROR_NETWORK_CERTIFICATE_INVALID_PATH As Integer = 9207
    Public Const ERROR_NETWORK_CERTIFICATE_REQUIRED As Integer = 9208
    Public Const ERROR_COULD_NOT_DELETE_FILE As Integer = 9209
    Public Const ERROR_NETWORK_SEMAPHORE_INVALID_PATH As Integer = 9210
    Public Const ERROR_NETWORK_LICENSE_FULL As Integer = 9211
    Public Const ERROR_NETWORK_SEMAPHORE_LOCK_FAILED As Integer = 9212
    Public Const ERROR_MODULE_NOT_ACTIVE As Integer = 9213

    ''' <summary>
    ''' File, registry and I/O codes carry on straight from 9213 instead of starting a new hundred.
    ''' A check for 9200 to 9299 therefore also takes in these codes and the later permission, SSL
    ''' certificate and volume licence codes.
    ''' </summary>
    Public Const ERROR_COULD_NOT_OPEN_FILE As Integer = 9214
    Public Const ERROR_COULD_NOT_READ_FILE As Integer = 9215
    Public Const ERROR_COULD_NOT_WRITE_FILE As Integer = 9216
    Public Const ERROR_COULD_NOT_OPEN_REGISTRY_KEY As Integer = 9217
    Public Const ERROR_COULD_NOT_READ_REGISTRY_KEY As Integer = 9218
    Public Const ERROR_COULD_NOT_WRITE_REGISTRY_KEY As Integer = 9219
    Public Const ERROR_IO_OPERATION_FAILED As Integer = 9220

    Public Const ERROR_COULD_NOT_READ_PERMISSIONS As Integer = 9221
    Public Const ERROR_COULD_NOT_SET_PERMISSIONS As Integer = 9222

    Public Const ERROR_SSL_CERTIFICATE_EXPORT_FAILED As Integer = 9223
    Public Const ERROR_SSL_CERTIFICATE_UNAVAILABLE As Integer = 9224

    Public Const ERROR_COULD_NOT_LOAD_VOLUME_DOWNLOADABLE_LICENSE As Integer = 9225

    Public Const ERROR_SYSTEM_TIME_VERIFICATION_FAILED As Integer = 9300
    Public Const ERROR_SYSTEM_TIME_INVALID As Integer = 9301
    Public Const ERROR_VIRTUAL_MACHINE_DETECTED As Integer = 9302

    Public Const ERROR_LICENSE_SYSTEM_IDENTIFIERS_DONT_MATCH As Integer = 9400
    Public Const ERROR_PLATFORM_ERROR As Integer = 9401
    Public Const ERROR_UNSUPPORTED_OS As Integer = 9402
    Public Const ERROR_MEMORY_ALLOCATION As Integer = 9403
    Public Const ERROR_LIBRARY_UNAVAILABLE As Integer = 9404
    Public Const ERROR_LIBRARY_FUNCTION_UNAVAILABLE As Integer = 9405

    ''' <summary>
    ''' This group starts at 9501, and 9500 itself has no name.
    ''' </summary>
    Public Const ERROR_TERMINAL_SERVICES As Integer = 9501
    Public Const ERROR_NOT_DEMO_OR_LICENCED As Integer = 9502
    Public Const ERROR_NOT_REGISTERED As Integer = 9503
    Public Const ERROR_INVALID_PRODUCT As Integer = 9504

#End Region

    ''' <summary>
    ''' These are public fields rather than properties, so either value can be replaced after
    ''' construction.
    ''' </summary>
    Public ErrorNumber As Integer
    Public ErrorString As String

    Public Sub New(ByVal errorNumber As Integer, ByVal errorString As String)
        Me.ErrorNumber = errorNumber
        Me.ErrorString = errorString
    End Sub
End Class
End Namespace
