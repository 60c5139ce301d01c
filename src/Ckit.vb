''' <summary>
''' The program's start and its connection to SOLIDWORKS, which ConvertFile and
''' MultiConvertForm reach as Ckit.swApplication.
''' </summary>
Module Ckit
    Public swApplication As SolidWorks.Interop.sldworks.SldWorks

    Public Sub Main()
        Try
            swApplication = CreateObject("SldWorks.Application")
        Catch
            swApplication = Nothing
        End Try
        If swApplication Is Nothing Then
            ErrMsg.ErrCall(1, True)
            Exit Sub
        End If

        If Not MTimeCheck.LicCheck(True) Then
            ErrMsg.ErrCall(6, True)
            Exit Sub
        End If

        Application.EnableVisualStyles()
        Application.Run(New MultiConvertForm)
    End Sub
End Module
