Imports SolidWorks.Interop.sldworks

Public Class StartTests
    Inherits WindowTest

    <Fact>
    Public Sub StartConnectsThenStopsAtTheLicenceCheck()
        ' OK answers the one message, which is the licence refusal; Main has already connected by
        ' then and returns without running the window.
        Answer(Press("OK"))
        DraneNor.Ckit.Main()

        Assert.IsType(Of SldWorks)(DraneNor.Ckit.swApplication)
        Assert.Equal({"不正な処理を検知しました"}, Messages)
        Assert.Empty(Application.OpenForms.OfType(Of DraneNor.MultiConvertForm))
    End Sub
End Class
