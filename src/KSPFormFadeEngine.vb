' Fades Windows Forms in and out by stepping their Opacity on a Windows Forms timer, and supplies
' three drop-down property editors that pick an integer with a track bar at design time. Each
' public fade method stores its target form or forms and a mode in shared fields, sets the timer
' interval from Speed and starts the timer. The Tick handler then branches on that mode, moves
' opacity by FadeIncrement, raises progress events and stops at the start or end opacity. One
' timer and one mode field serve every fade, so a new call takes over from any fade still running.
Imports System.ComponentModel
Imports System.Management
Imports System.Drawing.Drawing2D
Imports System.Drawing.Design
Imports System.ServiceProcess

''' <summary>
''' Drop-down editor whose AlphaBar track bar runs from 0 to 100.
''' </summary>
Public Class sheenPropertyEditor

    Inherits PropertyEditorBase

    ' *************************************************************************************************************************************
    ' Just like the IntegerBarPropertyEditor we must provide 2 overrides here. The GetEditControl method
    ' *************************************************************************************************************************************

    ' Create an instance of the editor user control we wish to use for
    ' editing the property

    Private WithEvents myControl As AlphaBar

    ''' <summary>
    ''' A new AlphaBar is built on each call. Maximum is set before Value because a TrackBar rejects
    ''' a value above its current Maximum with ArgumentOutOfRangeException.
    ''' </summary>
    Protected Overrides Function GetEditControl(ByVal PropertyName As String, _
                    ByVal CurrentValue As Object) As Control

        myControl = New AlphaBar()
        myControl.Visible = True
        myControl.TrackBar1.Maximum = 100
        myControl.TrackBar1.Value = CInt(CurrentValue)
        myControl.lbl1.Text = myControl.TrackBar1.Value
        Return myControl

    End Function

    ''' <summary>
    ''' Reads the value from the myControl field rather than the EditControl argument. OldValue is
    ''' kept if no control was created or the user canceled, so a canceled drop-down leaves the
    ''' property unchanged.
    ''' </summary>
    Protected Overrides Function GetEditedValue(ByVal EditControl As System.Windows.Forms.Control, ByVal PropertyName As String, ByVal OldValue As Object) As Object

        If myControl Is Nothing Then
            Return OldValue
        End If

        If myControl.IsCanceled = True Then
            Return OldValue
        Else
            Return myControl.TrackBar1.Value
        End If

    End Function

    ''' <summary>
    ''' The drop-down is closed only when the control hides itself; becoming visible is ignored.
    ''' </summary>
    Private Sub myControl_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles myControl.VisibleChanged

        ' Will be true if mycontrol.Close() is called from
        ' within the control - otherwise it'll be false

        If myControl.Visible = False Then
            Me.CloseDropDownWindow()

        End If

    End Sub

End Class
''' <summary>
''' Same as sheenPropertyEditor, except that the track bar runs from 0 to 255.
''' </summary>
Public Class fadedSegmentPropertyEditor

    Inherits PropertyEditorBase

    ' *************************************************************************************************************************************
    ' Just like the IntegerBarPropertyEditor we must provide 2 overrides here. The GetEditControl method
    ' *************************************************************************************************************************************

    ' Create an instance of the editor user control we wish to use for
    ' editing the property

    Private WithEvents myControl As AlphaBar

    Protected Overrides Function GetEditControl(ByVal PropertyName As String, _
                    ByVal CurrentValue As Object) As Control

        myControl = New AlphaBar()
        myControl.Visible = True
        ' 255 is set before Value, so a current value up to 255 is accepted. A larger value makes
        ' the assignment below throw.
        myControl.TrackBar1.Maximum = 255
        myControl.TrackBar1.Value = CInt(CurrentValue)
        myControl.lbl1.Text = myControl.TrackBar1.Value
        Return myControl

    End Function

    Protected Overrides Function GetEditedValue(ByVal EditControl As System.Windows.Forms.Control, ByVal PropertyName As String, ByVal OldValue As Object) As Object

        If myControl Is Nothing Then
            Return OldValue
        End If

        If myControl.IsCanceled = True Then
            Return OldValue
        Else
            Return myControl.TrackBar1.Value
        End If

    End Function

    Private Sub myControl_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles myControl.VisibleChanged

        ' Will be true if mycontrol.Close() is called from
        ' within the control - otherwise it'll be false

        If myControl.Visible = False Then
            Me.CloseDropDownWindow()

        End If

    End Sub

End Class
''' <summary>
''' Component placed on a form at design time; double-clicking it in the designer goes to
''' FadeInComplete.
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(KSPFormFadeEngine), "FadeEngine.png"), System.ComponentModel.DefaultEvent("FadeInComplete")> _
Public Class KSPFormFadeEngine
    Inherits System.ComponentModel.Component

#Region " Component Designer generated code "

    ''' <summary>
    ''' Adding itself to the container lets the container's disposal dispose this component as well.
    ''' </summary>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            ' The timer is created as a field, not inside components, so it has to be disposed
            ' here on its own.
            tmAnimate.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region

    ''' <summary>
    ''' Single timer shared by every fade mode; its Tick handler does all the stepping.
    ''' </summary>
    Friend WithEvents tmAnimate As New System.Windows.Forms.Timer
    Public Event FadeInComplete()
    Public Event FadeOutComplete()
    Public Event NewFormFadeInComplete()
    Public Event NewFormFadeOutComplete()
    Public Event StartOpacityChanged()
    Public Event EndOpacityChanged()
    Public Event SpeedChanged()
    Public Event FadeIncrementChanged()
    Public Event CrossFadeComplete()

    Public Event FadingIn()
    Public Event FadingOut()
    Public Event Crossfading()

    Private Enum Fading
        FadingIn
        FadingOut
        NewIn
        NewOut
        Crossfade
    End Enum
    ''' <summary>
    ''' Chooses the Tick branch; each public fade method sets it just before starting the timer.
    ''' </summary>
    Private fFading As Fading = Fading.FadingIn
    Private fnewForm As System.Windows.Forms.Form
    ''' <summary>
    ''' Forms taking part in a crossfade, held until the crossfade ends.
    ''' </summary>
    Private fFadeOutForm As System.Windows.Forms.Form, fFadeInForm As System.Windows.Forms.Form
    ''' <summary>
    ''' Set by each Fadeout call, whether True or False, and exposed through Closed.
    ''' </summary>
    Private bCloseForm As Boolean = False

    Private fForm As System.Windows.Forms.Form

    ''' <summary>
    ''' Each opacity is kept twice: as a 0 to 100 percentage for the property grid and as a 0 to 1
    ''' fraction that the fade code compares against. The start fraction defaults to 0, matching the
    ''' percentage.
    ''' </summary>
    Private iStartOpacityReturn As Integer = 0
    Private iStartOpacity As Single
    Private iEndOpacityReturn As Integer = 100
    Private iEndOpacity As Single = 1
    ''' <summary>
    ''' Timer interval in milliseconds; 1 is the smallest interval a Windows Forms timer accepts.
    ''' </summary>
    Private iSpeed As Integer = 1
    ''' <summary>
    ''' Opacity change per tick; the default 0.01 gives about 100 ticks for a full 0 to 1 fade.
    ''' </summary>
    Private iStep As Single = 0.01
    Private iCurrentOpacity As Single
    Private iCurrentFadeInOpacity As Single


    <Category("Settings")> _
    Public Property Form() As System.Windows.Forms.Form

        Get
            Return Me.fForm
        End Get
        Set(ByVal Value As System.Windows.Forms.Form)
            Me.fForm = Value
        End Set

    End Property

    <Category("Settings"), Editor(GetType(integerbarPropertyEditor), GetType(UITypeEditor))> _
    Public Property StartOpacity() As Integer

        Get
            Return iStartOpacityReturn
        End Get
        Set(ByVal Value As Integer)

            ' Out-of-range input is clamped, not rejected: -5 is stored as 0 and 140 as 100.
            If Value < 0 Then Value = 0
            If Value > 100 Then Value = 100

            Me.iStartOpacityReturn = Value

            ' This maps a percentage to a Form opacity, e.g. 37 becomes 0.37. The rounding keeps
            ' it to two places, as the tick handler rounds the opacity it compares with it.
            Me.iStartOpacity = CSng(Math.Round(Value / 100, 2))
            RaiseEvent StartOpacityChanged()

        End Set

    End Property
    <Category("Settings"), Editor(GetType(integerbarPropertyEditor), GetType(UITypeEditor))> _
    Public Property EndOpacity() As Integer

        Get
            Return Me.iEndOpacityReturn
        End Get
        Set(ByVal Value As Integer)

            If Value < 0 Then Value = 0
            If Value > 100 Then Value = 100

            Me.iEndOpacityReturn = Value

            ' 100 maps to 1.0, fully opaque, which is the default end point.
            Me.iEndOpacity = CSng(Math.Round(Value / 100, 2))
            RaiseEvent EndOpacityChanged()

        End Set

    End Property

    <Category("Settings"), DefaultValue(1)> _
    Public Property Speed() As Integer

        Get
            Return Me.iSpeed
        End Get
        Set(ByVal Value As Integer)
            ' Anything below 1, including 0 and negative values, becomes 1, so the timer interval
            ' assignment never receives an invalid value.
            If Value < 1 Then Value = 1
            Me.iSpeed = Value
            RaiseEvent SpeedChanged()

        End Set

    End Property

    <Category("Settings"), DefaultValue(0.01)> _
    Public Property FadeIncrement() As Single

        Get
            Return Me.iStep
        End Get
        Set(ByVal Value As Single)

            ' Clamped to 0..1 and then rounded to two places, so 0.037 is stored as 0.04 and 1.5
            ' as 1.
            If Value < 0 Then Value = 0
            If Value > 1 Then Value = 1
            Me.iStep = CSng(Math.Round(Value, 2))
            RaiseEvent FadeIncrementChanged()

        End Set

    End Property

    ''' <summary>
    ''' Reports the CloseForm argument of the last Fadeout call, not whether the form has actually
    ''' closed.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property Closed() As Boolean

        Get
            Return Me.bCloseForm
        End Get

    End Property

    ''' <summary>
    ''' Does nothing when no Form is set. Otherwise the opacity is reset to the start value first,
    ''' so each fade-in begins from StartOpacity whatever the form showed before.
    ''' </summary>
    Public Sub FadeIn()
        If Me.fForm Is Nothing Then Exit Sub

        Me.fFading = Fading.FadingIn

        Me.fForm.Opacity = Me.iStartOpacity

        Me.tmAnimate.Interval = Me.Speed
        Me.tmAnimate.Start()

    End Sub
    ''' <summary>
    ''' Unlike FadeIn, the opacity is not reset: the fade-out begins from whatever opacity the form
    ''' has now.
    ''' </summary>
    Public Sub Fadeout(ByVal CloseForm As Boolean)
        If Me.fForm Is Nothing Then Exit Sub

        Me.bCloseForm = CloseForm
        Me.fFading = Fading.FadingOut

        Me.tmAnimate.Interval = Me.Speed
        Me.tmAnimate.Start()

    End Sub
    ''' <summary>
    ''' The form's opacity is lowered before Show, so it first appears at the start opacity instead
    ''' of fully opaque.
    ''' </summary>
    Public Sub FadeNewFormIn(ByVal newForm As System.Windows.Forms.Form)
        Me.fnewForm = newForm
        Me.fFading = Fading.NewIn

        Me.fnewForm.Opacity = Me.iStartOpacity
        Me.tmAnimate.Interval = Me.Speed
        Me.fnewForm.Show()
        Me.tmAnimate.Start()
    End Sub
    ''' <summary>
    ''' The form is neither shown nor reset here, so it fades from its current opacity. Once the
    ''' start opacity is reached, the Tick handler hides it.
    ''' </summary>
    Public Sub FadeNewFormOut(ByVal newForm As System.Windows.Forms.Form)
        Me.fnewForm = newForm
        Me.fFading = Fading.NewOut

        Me.tmAnimate.Interval = Me.Speed
        Me.tmAnimate.Start()
    End Sub
    ''' <summary>
    ''' The incoming form is placed over the outgoing one. StartPosition must be Manual, otherwise
    ''' Show would reposition it and ignore the copied Location.
    ''' </summary>
    Public Sub Crossfade(ByVal FadeOutForm As System.Windows.Forms.Form, ByVal FadeInForm As System.Windows.Forms.Form)

        Me.fFadeOutForm = FadeOutForm
        Me.fFadeInForm = FadeInForm

        Me.fFadeInForm.Opacity = Me.iStartOpacity
        Me.fFadeInForm.StartPosition = FormStartPosition.Manual
        Me.fFadeInForm.Location = Me.fFadeOutForm.Location
        ' Shown before the timer starts and at start opacity, so both forms are on screen from the
        ' first tick.
        Me.fFadeInForm.Show()

        Me.fFading = Fading.Crossfade

        Me.tmAnimate.Interval = Me.Speed
        Me.tmAnimate.Start()
    End Sub

        ''' <summary>
        ''' Each tick moves one step in the current mode. The timer is stopped before any completion
        ''' event is raised, so handlers of those events can start another fade on this same timer.
        ''' </summary>
        Private Sub tmAnimate_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmAnimate.Tick

            Select Case fFading
                Case Fading.FadingIn
                    Me.fForm.Opacity += Me.FadeIncrement

                    RaiseEvent FadingIn()

                    Me.iCurrentOpacity = CSng(Math.Round(Me.fForm.Opacity, 2))
                    ' The fade ends on the first step whose opacity, rounded to two places, reaches
                    ' the end opacity: 0.05 from 0.20 to 0.80 stops on 0.80, and 0.03 from 0 stops
                    ' on 0.81.
                    If Me.iCurrentOpacity >= Me.iEndOpacity Then
                        Me.tmAnimate.Stop()
                        RaiseEvent FadeInComplete()
                    End If
                Case Fading.FadingOut
                    Me.fForm.Opacity -= Me.FadeIncrement

                    RaiseEvent FadingOut()

                    ' Rounding to two places absorbs floating-point drift. From 1.0 toward a start
                    ' of 0.20 in steps of 0.05, the fade stops on 0.20 after 16 ticks.
                    Me.iCurrentOpacity = CSng(Math.Round(Me.fForm.Opacity, 2))
                    If Me.iCurrentOpacity <= Me.iStartOpacity Then
                        Me.tmAnimate.Stop()
                        ' Closing only after Stop means no later tick touches the closed form.
                        ' Handlers of FadeOutComplete run after the close.
                        If Me.bCloseForm Then Me.fForm.Close()
                        RaiseEvent FadeOutComplete()
                    End If
                Case Fading.NewIn
                    Me.fnewForm.Opacity += Me.FadeIncrement

                    RaiseEvent FadingIn()

                    Me.iCurrentOpacity = CSng(Math.Round(Me.fnewForm.Opacity, 2))
                    If Me.iCurrentOpacity >= Me.iEndOpacity Then
                        Me.tmAnimate.Stop()
                        RaiseEvent NewFormFadeInComplete()
                    End If
                Case Fading.NewOut
                    Me.fnewForm.Opacity -= Me.FadeIncrement

                    RaiseEvent FadingOut()

                    Me.iCurrentOpacity = CSng(Math.Round(Me.fnewForm.Opacity, 2))

                    If Me.iCurrentOpacity <= Me.iStartOpacity Then
                        Me.tmAnimate.Stop()
                        ' The form is hidden, not closed, so it can be faded back in with
                        ' FadeNewFormIn.
                        Me.fnewForm.Hide()
                        RaiseEvent NewFormFadeOutComplete()
                    End If

                Case Fading.Crossfade
                    Me.fFadeOutForm.Opacity -= Me.FadeIncrement
                    Me.fFadeInForm.Opacity += Me.FadeIncrement

                    RaiseEvent Crossfading()

                    ' Both opacities are rounded before testing, like the single-form modes.
                    Me.iCurrentOpacity = CSng(Math.Round(Me.fFadeOutForm.Opacity, 2))
                    Me.iCurrentFadeInOpacity = CSng(Math.Round(Me.fFadeInForm.Opacity, 2))

                    ' Either limit ends the crossfade. With an outgoing form at 1.0, start 0.20
                    ' and end 0.80 at step 0.05, both reach their limits together after 12 ticks.
                    If Me.iCurrentOpacity <= Me.iStartOpacity Or Me.iCurrentFadeInOpacity >= Me.iEndOpacity Then
                        Me.tmAnimate.Stop()
                        ' Only the outgoing form is hidden. The incoming form stays at the opacity
                        ' it reached, which may be below fully opaque.
                        Me.fFadeOutForm.Hide()
                        RaiseEvent CrossFadeComplete()
                    End If

            End Select

        End Sub

End Class
''' <summary>
''' Editor attached to StartOpacity and EndOpacity; its value is shown with a percent sign.
''' </summary>
Public Class integerbarPropertyEditor

    Inherits PropertyEditorBase

    ' *************************************************************************************************************************************
    ' Just like the IntegerBarPropertyEditor we must provide 2 overrides here. The GetEditControl method
    ' *************************************************************************************************************************************

    ' Create an instance of the editor user control we wish to use for
    ' editing the property

    Private WithEvents myControl As IntegerBar

    Protected Overrides Function GetEditControl(ByVal PropertyName As String, _
                    ByVal CurrentValue As Object) As Control

        myControl = New IntegerBar()
        myControl.Visible = True
        ' No Maximum is set here, so the accepted range is whatever IntegerBar gives tb1.
        myControl.tb1.Value = CInt(CurrentValue)
        myControl.lbl1.Text = myControl.tb1.Value & "%"
        Return myControl

    End Function

    Protected Overrides Function GetEditedValue(ByVal EditControl As System.Windows.Forms.Control, ByVal PropertyName As String, ByVal OldValue As Object) As Object

        If myControl Is Nothing Then
            Return OldValue
        End If

        If myControl.IsCanceled = True Then
            Return OldValue
        Else
            Return myControl.tb1.Value
        End If

    End Function

    Private Sub myControl_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles myControl.VisibleChanged

        ' Will be true if mycontrol.Close() is called from
        ' within the control - otherwise it'll be false

        If myControl.Visible = False Then
            Me.CloseDropDownWindow()

        End If

    End Sub
End Class
