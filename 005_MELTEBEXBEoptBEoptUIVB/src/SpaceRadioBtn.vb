' Wraps two inner buttons, a colour swatch and a text label, into one selectable control that
' reports clicks as a single event. The appearance properties read and write straight through to
' those two buttons and keep no state of their own. A click on either button raises
' SpaceButtonEvent as a single click, carrying the current SpaceType. Mouse releases on either
' button go through one shared routine that also raises the event as a double click when two
' releases come close enough together.
Imports System.Windows.Forms
Imports MELTEBEX.BEopt.BEoptCommon

Public Class SpaceRadioBtn

    Public Delegate Sub SpaceColorButtonEventHandler(ByVal sender As Object, ByVal e As SpaceButtonDataEventArgs)
    ''' <summary>
    ''' Handlers cannot tell which inner button was used; they get this control as sender plus the
    ''' space type and click kind.
    ''' </summary>
    Public Event SpaceButtonEvent As SpaceColorButtonEventHandler

    ''' <summary>
    ''' Gives callers direct access to the inner buttons, so they can change them beyond what the
    ''' properties below cover.
    ''' </summary>
    Public ReadOnly Property ColorButton() As Button
        Get
            Return Me.Button
        End Get
    End Property

    Public ReadOnly Property SpaceDescButton() As Button
        Get
            Return Me.SpaceDesc
        End Get
    End Property

    Property SpaceImage() As Image
        Get
            Return Button.Image
        End Get
        Set(ByVal Value As Image)
            Button.Image = Value
        End Set
    End Property

    Property SpaceText() As String
        Get
            Return SpaceDesc.Text
        End Get
        Set(ByVal Value As String)
            SpaceDesc.Text = Value
        End Set
    End Property

    Property SpaceColor() As Color
        Get
            Return Button.BackColor
        End Get
        Set(ByVal Value As Color)
            Button.BackColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Only takes visible effect when the inner button draws in flat style.
    ''' </summary>
    Property SpaceColorBorderSize() As Integer
        Get
            Return Button.FlatAppearance.BorderSize
        End Get
        Set(ByVal Value As Integer)
            Button.FlatAppearance.BorderSize = Value
        End Set
    End Property

    Property SpaceTextBorderSize() As Integer
        Get
            Return SpaceDesc.FlatAppearance.BorderSize
        End Get
        Set(ByVal Value As Integer)
            SpaceDesc.FlatAppearance.BorderSize = Value
        End Set
    End Property

    Property SpaceTextBackgroundColor() As Color
        Get
            Return SpaceDesc.BackColor
        End Get
        Set(ByVal Value As Color)
            SpaceDesc.BackColor = Value
        End Set
    End Property

    Property SpaceTextMouseOverColor() As Color
        Get
            Return SpaceDesc.FlatAppearance.MouseOverBackColor
        End Get
        Set(ByVal Value As Color)
            SpaceDesc.FlatAppearance.MouseOverBackColor = Value
        End Set
    End Property

    Property SpaceTextMouseDownColor() As Color
        Get
            Return SpaceDesc.FlatAppearance.MouseDownBackColor
        End Get
        Set(ByVal Value As Color)
            SpaceDesc.FlatAppearance.MouseDownBackColor = Value
        End Set
    End Property

    Property SpaceTextFont() As Font
        Get
            Return SpaceDesc.Font
        End Get
        Set(ByVal Value As Font)
            SpaceDesc.Font = Value
        End Set
    End Property

    ''' <summary>
    ''' A quick double click raises this single-click event twice, once per Click, and the
    ''' double-click event from the mouse-up path besides.
    ''' </summary>
    Private Sub Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))
            RaiseEvent SpaceButtonEvent(Me, New SpaceButtonDataEventArgs(_spaceType, CommonEnums.ClickTypeEnum.Single))
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Dim _spaceType As Integer
    ''' <summary>
    ''' Any integer is accepted; its value is copied into each event raised.
    ''' </summary>
    Property SpaceType() As Integer
        Get
            Return _spaceType
        End Get
        Set(ByVal Value As Integer)
            _spaceType = Value
        End Set
    End Property

    Private Sub SpaceDesc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SpaceDesc.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))
            RaiseEvent SpaceButtonEvent(Me, New SpaceButtonDataEventArgs(_spaceType, CommonEnums.ClickTypeEnum.Single))
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Both inner buttons feed one routine, so the two share a single timing state.
    ''' </summary>
    Private Sub Button_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Button.MouseUp
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender) + CommonMethods.ToBEoptString(e))
            OnUserControlMouseUp(sender, e)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub SpaceDesc_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SpaceDesc.MouseUp
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender) + CommonMethods.ToBEoptString(e))
            OnUserControlMouseUp(sender, e)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Because these locals are Static in an instance method, they persist between calls, and each
    ''' control instance keeps its own copy.
    ''' </summary>
    Private Sub OnUserControlMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Starting at MinValue makes the first release ever seen too far from it to count as a
        ' double click.
        Static _DateLast As DateTime = DateTime.MinValue
        ' The starting value is the colour button, so the first release is always compared against
        ' that button.
        Static _SenderLast As Button = Button
        Dim _DateNow As DateTime = DateTime.Now
        ' With a double-click time of 500 ms, a second release on the same button 300 ms after the
        ' first raises Double; a release on the other button, or one 600 ms later, does not.
        If _SenderLast.Equals(sender) AndAlso (_DateNow - _DateLast).TotalMilliseconds <= SystemInformation.DoubleClickTime Then
            RaiseEvent SpaceButtonEvent(Me, New SpaceButtonDataEventArgs(_spaceType, CommonEnums.ClickTypeEnum.Double))
        End If
        ' The time is reset after every release, so a third quick release on the same button
        ' raises Double again.
        _DateLast = _DateNow
        ' Both inner controls are buttons, so this cast succeeds for every sender routed here.
        _SenderLast = DirectCast(sender, Button)
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub
End Class

''' <summary>
''' Carries the space type and click kind for SpaceButtonEvent.
''' </summary>
Public Class SpaceButtonDataEventArgs
    Inherits EventArgs

    Private _clickType As CommonEnums.ClickTypeEnum
    Private ReadOnly _spaceType As Integer

    Public Sub New(ByVal type As Integer, ByVal [click] As CommonEnums.ClickTypeEnum)
        Try
            _spaceType = type
            _clickType = [click]
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the space type, the click kind may be changed after construction.
    ''' </summary>
    Public Property ClickType() As CommonEnums.ClickTypeEnum
        Get
            Return _clickType
        End Get
        Set(ByVal Value As CommonEnums.ClickTypeEnum)
            _clickType = Value
        End Set
    End Property

    ReadOnly Property SpaceType() As Integer
        Get
            Return _spaceType
        End Get
    End Property

End Class
