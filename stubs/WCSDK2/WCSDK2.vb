' A plain stand-in for the scanner SDK's COM component WCSDK2. The component holds the scanner
' driver, the recognition engine and the licence checks, and can't be had here, so this library
' only lets the two sample windows build and run: every licence call refuses, the SDK is never
' started, and the calls that need it answer as an SDK that is not started. With the SDK
' installed, the interop of its type library takes this library's place.

Public Interface IIApplication
    Function InitSDK(ByVal serial As String, ByVal oem As String, ByVal product As String, ByVal hWnd As Integer) As Integer
    Function InitSDKByKeyPro(ByVal oem As String, ByVal product As String, ByVal hWnd As Integer) As Integer
    Function DoCheckLocalRegisterFileOK(ByVal oem As String, ByVal product As String, ByVal hWnd As Integer, ByVal file As String) As Integer
    Function ScanCardtoMemory(ByVal count As Integer, ByVal file As String) As Integer
    Function ScanCardtoMemoryOnWnd(ByVal count As Integer, ByVal file As String, ByVal hWnd As Integer, ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer) As Integer
    Function CalibrateScanner() As Integer
    Function RecogCardInMemory(ByVal charset As UShort, ByRef result As String) As Integer
    Sub UnInitSDK()
    ReadOnly Property CharSetCount As Integer
    ReadOnly Property CharSetInSeq(ByVal seq As UInteger) As UShort
End Interface

<CoClass(GetType(IApplicationClass))>
Public Interface IApplication
    Inherits IIApplication
End Interface

<Guid("D917BB91-F66C-4227-AAD2-FB40DE9C140A")>
Public Class IApplicationClass
    Implements IApplication

    'Return codes, as WCS_RTN numbers them.
    Private Const WCSDK_SCANNER_INIT_ERROR As Integer = 1
    Private Const WCSDK_KERNEL_INIT_ERROR As Integer = 2
    Private Const WCSDK_LICENSE_CODE_ERROR As Integer = 3
    Private Const WCSDK_KEYPRO_ERR As Integer = 28
    Private Const WCSDK_REGGED_ERR As Integer = 29

    'The charsets this stand-in lists, by position.
    Private ReadOnly m_CharSets As UShort() = {&H409US, &H404US, &H411US}

    'No licence is held here, so the three licence calls always refuse.
    Public Function InitSDK(ByVal serial As String, ByVal oem As String, ByVal product As String, ByVal hWnd As Integer) As Integer Implements IIApplication.InitSDK
        Return WCSDK_LICENSE_CODE_ERROR
    End Function
    Public Function InitSDKByKeyPro(ByVal oem As String, ByVal product As String, ByVal hWnd As Integer) As Integer Implements IIApplication.InitSDKByKeyPro
        Return WCSDK_KEYPRO_ERR
    End Function
    Public Function DoCheckLocalRegisterFileOK(ByVal oem As String, ByVal product As String, ByVal hWnd As Integer, ByVal file As String) As Integer Implements IIApplication.DoCheckLocalRegisterFileOK
        Return WCSDK_REGGED_ERR
    End Function

    'The SDK is never started, so no scanner is opened and no file is written.
    Public Function ScanCardtoMemory(ByVal count As Integer, ByVal file As String) As Integer Implements IIApplication.ScanCardtoMemory
        Return WCSDK_SCANNER_INIT_ERROR
    End Function
    Public Function ScanCardtoMemoryOnWnd(ByVal count As Integer, ByVal file As String, ByVal hWnd As Integer, ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer) As Integer Implements IIApplication.ScanCardtoMemoryOnWnd
        Return WCSDK_SCANNER_INIT_ERROR
    End Function
    Public Function CalibrateScanner() As Integer Implements IIApplication.CalibrateScanner
        Return WCSDK_SCANNER_INIT_ERROR
    End Function
    Public Function RecogCardInMemory(ByVal charset As UShort, ByRef result As String) As Integer Implements IIApplication.RecogCardInMemory
        result = ""
        Return WCSDK_KERNEL_INIT_ERROR
    End Function
    Public Sub UnInitSDK() Implements IIApplication.UnInitSDK
    End Sub

    Public ReadOnly Property CharSetCount As Integer Implements IIApplication.CharSetCount
        Get
            Return m_CharSets.Length
        End Get
    End Property
    Public ReadOnly Property CharSetInSeq(ByVal seq As UInteger) As UShort Implements IIApplication.CharSetInSeq
        Get
            Return m_CharSets(seq)
        End Get
    End Property
End Class
