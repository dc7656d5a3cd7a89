' Shows the printer driver's own document-properties window for the printer named in a
' PrinterSettings object. ShowDialog checks that the settings, a non-empty printer name and a
' parent control are all present, and shows a message box for the first one that is missing.
' Otherwise the settings' DEVMODE is handed to the driver, and if the user accepts, the edited
' copy is written back into both the printer settings and their default page settings. Settings
' and Parent must both be assigned before ShowDialog is called.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Text
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices

Public Class PrinterPropertiesDialog
    Inherits Component

    ''' <summary>
    ''' Supplies the window handle that owns the driver window.
    ''' </summary>
    Private fatherControl As Control = Nothing
    ''' <summary>
    ''' Accepted changes are written into this same object.
    ''' </summary>
    Private printerSettings As PrinterSettings = Nothing


    Public Property Parent() As Control
        Get
            Return fatherControl
        End Get
        Set(ByVal value As Control)
            fatherControl = value
        End Set
    End Property

    Public Property Settings() As PrinterSettings
        Get
            Return printerSettings
        End Get
        Set(ByVal value As PrinterSettings)
            printerSettings = value
        End Set
    End Property

    Public Sub ShowDialog()
        If Not printerSettings Is Nothing Then
            If Settings.PrinterName <> "" Then
                If Not fatherControl Is Nothing Then
                    OpenPrinterPropertiesDialog()
                Else
                    MsgBox("This control needs to have a parent to work correctly")
                End If
            Else
                MsgBox("The printer name is empty")
            End If
        Else
            MsgBox("This control needs a PrinterSettings object to work")
        End If
    End Sub

    Private Sub OpenPrinterPropertiesDialog()
        Dim pDevMode As IntPtr

        ' GetHdevmode allocates a new global handle that this method must free.
        Dim hDevMode As IntPtr = printerSettings.GetHdevmode(printerSettings.DefaultPageSettings)
        Dim pDevModeIn As IntPtr = GlobalLock(hDevMode)
        ' fMode 0 only returns the byte size of the driver's full DEVMODE, which can exceed the
        ' public structure because of driver-private data.
        Dim cb As Integer = DocumentProperties(fatherControl.Handle, IntPtr.Zero, _
            printerSettings.PrinterName, pDevModeIn, pDevModeIn, 0)

        pDevMode = Marshal.AllocHGlobal(cb)

        ' Fills the buffer sized above; passing the parent's handle makes the driver window
        ' owned by that form. The driver answers IDOK (1) only when the user accepts; after
        ' Cancel the buffer holds nothing to apply, so the settings stay as they were.
        Dim answer As Integer = DocumentProperties(fatherControl.Handle, IntPtr.Zero, _
            printerSettings.PrinterName, pDevMode, pDevModeIn, 14)

        GlobalUnlock(hDevMode)
        If answer = 1 Then
            printerSettings.SetHdevmode(pDevMode)
            printerSettings.DefaultPageSettings.SetHdevmode(pDevMode)
        End If
        ' The handle is released whether or not the user accepted.
        GlobalFree(hDevMode)
        ' Freed only after the SetHdevmode calls, when made, have read it.
        Marshal.FreeHGlobal(pDevMode)
    End Sub
#Region "Microsoft Method"
    ''' <summary>
    ''' fMode 14 combines DM_IN_BUFFER (8), DM_IN_PROMPT (4) and DM_OUT_BUFFER (2).
    ''' </summary>
    Private Declare Function DocumentProperties Lib "winspool.drv" Alias _
"DocumentPropertiesW" (ByVal hwnd As IntPtr, ByVal hPrinter As IntPtr, _
<MarshalAs(UnmanagedType.LPWStr)> ByVal pDeviceName As String, ByVal pDevModeOutput As IntPtr, _
ByVal pDevModeInput As IntPtr, ByVal fMode As Int32) As Int32

    Private Declare Function GlobalLock Lib "kernel32.dll" (ByVal hMem As IntPtr) As IntPtr
    Private Declare Function GlobalUnlock Lib "kernel32.dll" (ByVal hMem As IntPtr) As Boolean
    Private Declare Function GlobalFree Lib "kernel32.dll" (ByVal hMem As IntPtr) As Boolean
#End Region
End Class
