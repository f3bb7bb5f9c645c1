' Application startup checks that the joystick configuration form can be built, and shows a
' critical message and stops the process if it cannot. Any unhandled exception is shown with its
' stack trace and also ends the process. DeviceProfile holds a control-board tree and a
' power-board tree.
#Region "Startup/Compile Settings"

Option Strict Off
Option Explicit On
Option Infer Off

#End Region

Namespace My
Partial Friend Class MyApplication

    Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
        Try
            ' The instance is discarded; constructing it is the check, and any exception it throws
            ' leads to the error message and End.
            Dim j As New RoborunPlus.frmJoystickConfig
        Catch ex As Exception
            MsgBox("Unable to load joystick driver." & vbCrLf & ex.Message, MsgBoxStyle.SystemModal + MsgBoxStyle.Critical)
            End
        End Try
    End Sub

    Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
        ' The message is shown system-modal so it stays on top even when no form is active.
        MsgBox(e.Exception.Message + vbCrLf + vbCrLf + e.Exception.StackTrace, MsgBoxStyle.SystemModal, "Unhandled Exception Occured")
        End
    End Sub
End Class
End Namespace

''' <summary>
''' The setters store values unchecked, so either tree is Nothing until assigned.
''' </summary>
Public Class DeviceProfile
    Private _controlBoardTree As TreeHelpers.TextValueTree
    Public Property ControlBoardTree() As TreeHelpers.TextValueTree
        Get
            Return _controlBoardTree
        End Get
        Set(ByVal value As TreeHelpers.TextValueTree)
            _controlBoardTree = value
        End Set
    End Property

    Private _powerBoardTree As TreeHelpers.TextValueTree
    Public Property PowerBoardTree() As TreeHelpers.TextValueTree
        Get
            Return _powerBoardTree
        End Get
        Set(ByVal value As TreeHelpers.TextValueTree)
            _powerBoardTree = value
        End Set
    End Property

End Class
