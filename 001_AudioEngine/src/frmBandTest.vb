''' <summary>
''' Editor of FxBandTest: the Q knob, and the level of each band of the last block the effect
''' measured, drawn as bars from the lowest band to the highest, with the loudest band named.
''' </summary>
Public Class frmBandTest
    ''' <summary>
    ''' The effect whose events update the knob and the bars.
    ''' </summary>
    Public WithEvents VSTBandTest As DrateRix.FxBandTest
    Private WithEvents QCtrl As New BriteRel.GFPotParameter("Q", "", 32, 32)
    ''' <summary>
    ''' The latest list from the audio thread. The painter reads it through a local reference.
    ''' </summary>
    Private Levels As List(Of DrateRix.FxBandTest.BandLevelClass)
    ''' <summary>
    ''' evUpdateControls can arrive before Load has set the knob's range.
    ''' </summary>
    Private Loaded As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmBandTest_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The container is placed first because ScaleToDPI sizes the window from CtrlContainer1.
        CtrlContainer1.Controls.Add(GfControlContainer1)
        ScaleToDPI()
        GfControlContainer1.BackColor = Color.WhiteSmoke
        QCtrl.Rect = New Rectangle(4, 4, 60, 70)
        ' The range comes from the effect's tables for parameter 0, so the knob shows and sends
        ' denormalized values.
        QCtrl.MinValue = DrateRix.FxBandTest.MinValues(0)
        QCtrl.MaxValue = DrateRix.FxBandTest.MaxValues(0)
        QCtrl.FormatString = "#0.0"
        GfControlContainer1.AddControl(QCtrl)
        Loaded = True
    End Sub

    Private Sub VSTBandTest_evUpdateControls() Handles VSTBandTest.evUpdateControls
        If Not Loaded Then Exit Sub
        QCtrl.CurValue = VSTBandTest.Program_GetDeNormalizedParamValue(0)
        GfControlContainer1.Refresh()
    End Sub

    Private Sub QCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles QCtrl.ValueChanged
        VSTBandTest.Program_SetDeNormalizedParameter(0, NewValue)
    End Sub

    ''' <summary>Raised on the audio thread; the bars are redrawn on the form's thread.</summary>
    Private Sub VSTBandTest_BandLevelsUpdated(ByVal BandLevels As List(Of DrateRix.FxBandTest.BandLevelClass)) Handles VSTBandTest.BandLevelsUpdated
        Levels = BandLevels
        ' IsHandleCreated keeps BeginInvoke from being called before the window exists.
        ' BeginInvoke does not wait, so the audio thread is not held up.
        If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf GfControlContainer1.Invalidate))
    End Sub

    Private Sub GfControlContainer1_Post_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles GfControlContainer1.Post_Paint
        ' Taken once, so a list arriving during the paint does not mix with this one.
        Dim L As List(Of DrateRix.FxBandTest.BandLevelClass) = Levels
        If L Is Nothing OrElse L.Count = 0 Then Exit Sub
        ' Leaves 76 pixels on the left for the knob and room below the bars for the frequency
        ' text, all scaled to the DPI.
        Dim Area As New Rectangle(BriteRel.DPI.ScaleX(76), BriteRel.DPI.ScaleY(8), GfControlContainer1.Width - BriteRel.DPI.ScaleX(84), GfControlContainer1.Height - BriteRel.DPI.ScaleY(32))
        Dim Max As Double = 0
        Dim Loudest As DrateRix.FxBandTest.BandLevelClass = L(0)
        For Each B In L
            ' Loudest is the first band with the strictly highest level; on a tie the earlier band
            ' wins.
            If B.Level > Max Then Max = B.Level : Loudest = B
        Next
        ' When every level is 0 or less, nothing is drawn, and the division below never sees zero.
        If Max <= 0 Then Exit Sub
        ' Example: an area 400 pixels wide with 20 bands gives 20 pixels per band, drawn as
        ' 19-pixel bars with a 1-pixel gap.
        Dim W As Single = CSng(Area.Width / L.Count)
        For i As Integer = 0 To L.Count - 1
            ' Each height is in proportion to the loudest band, which fills the whole height.
            Dim H As Single = CSng(Area.Height * L(i).Level / Max)
            e.Graphics.FillRectangle(If(L(i) Is Loudest, Brushes.Crimson, Brushes.SteelBlue), Area.Left + i * W, Area.Bottom - H, Math.Max(1, W - 1), H)
        Next
        e.Graphics.DrawString(Format(Loudest.Info_BandFreq, "0.0") & " Hz", Font, Brushes.Black, Area.Left, Area.Bottom + 2)
    End Sub
End Class
