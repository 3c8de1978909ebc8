''' <summary>
''' Places each part of the library once on one form. The first argument names the image to show.
''' </summary>
Module Program
    Sub Main(ByVal args As String())
        ' Application.Run shows the form and keeps the message loop running until that form
        ' closes.
        Application.Run(New ExampleForm(If(args.Length > 0, args(0), "")))
    End Sub
End Module

Public Class ExampleForm
    Inherits Form

    Private ReadOnly imageBox As New KSPFormImageBox With {.Location = New Point(10, 10), .Size = New Size(400, 300), .SizeMode = PictureBoxSizeMode.Zoom}
    Private ReadOnly textBox As New KSPFormTextBox With {.Location = New Point(10, 320), .Width = 200}
    Private ReadOnly grid As New PropertyGrid With {.Location = New Point(420, 10), .Size = New Size(300, 400)}
    Private ReadOnly grayButton As New Button With {.Location = New Point(220, 318), .Text = "Gray"}
    Private ReadOnly notifyButton As New Button With {.Location = New Point(310, 318), .Text = "Notify"}
    Private ReadOnly imageEngine As New KSPFormImageEngine()
    ''' <summary>
    ''' WithEvents lets the Handles clauses on the two notifier handlers below attach to this
    ''' instance.
    ''' </summary>
    Private WithEvents notifier As New KSPFormNotifier With {.TitleText = "ZalraLor", .MessageText = "A message from the notifier."}
    Private ReadOnly fadeEngine As New KSPFormFadeEngine()

    Public Sub New(ByVal imagePath As String)
        Text = "ZalraLor example"
        ClientSize = New Size(730, 420)
        imageBox.LoadImage(imagePath)
        imageBox.ToolBar = True
        textBox.WaterText = "Type a number"
        textBox.isNumeric = True
        grid.SelectedObject = imageBox
        AddHandler grayButton.Click, AddressOf GrayButton_Click
        AddHandler notifyButton.Click, Sub() notifier.Show()
        Controls.AddRange(New Control() {imageBox, textBox, grid, grayButton, notifyButton})
        ' The engine needs its form before OnLoad runs, because FadeIn exits without doing
        ' anything while Form is Nothing.
        fadeEngine.Form = Me
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' On a new engine the start opacity is 0, the end is 1, the step is 0.01 and the interval
        ' is 1, so the form fades in from invisible over 100 ticks.
        fadeEngine.FadeIn()
    End Sub

    Private Sub GrayButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' With no image loaded there is nothing to convert.
        If imageBox.Image Is Nothing Then Exit Sub
        ' The engine is handed a new Bitmap made from the displayed image, and the result of
        ' EffectImage replaces the picture.
        imageEngine.CurrentImage = New Bitmap(imageBox.Image)
        imageBox.Image = imageEngine.EffectImage(ImageMode.GrayScale)
    End Sub

    Private Sub Notifier_LinkClicked() Handles notifier.LinkClicked
        Console.WriteLine("Notifier: message clicked")
    End Sub

    Private Sub Notifier_Close() Handles notifier.Close
        Console.WriteLine("Notifier: closed")
    End Sub
End Class
