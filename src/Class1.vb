' Registers the AutoCAD command "test", which builds a palette set holding one UserControl1 the
' first time and makes it visible on every run.
Imports acad_App = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.ApplicationServices
Public Class Class1
    Dim myPaletteSet As PaletteSet
    Dim myUserControl As UserControl1
    <CommandMethod("test")> _
    Sub main()
        Try
            ' The palette and its control are created only while this field is unset, so later
            ' runs just show the existing palette again.
            If myPaletteSet = Nothing Then
                myUserControl = New UserControl1()
                myPaletteSet = New PaletteSet("")
                myPaletteSet.Add("Test", myUserControl)
            End If
            myPaletteSet.Visible = True
            myPaletteSet.Name = "PaletteSet"


        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
