' Defines shared editing limits: the shortest event length in beats, the DPI-scaled pixel
' tolerance for grabbing an event edge to resize it, and the allowed ranges for clip gain and
' channel volume.
Option Strict On
Imports System.Windows.Forms
Imports BriteRel.OSWrappers
Imports AudioEngine


Public Class ConstantsAndTypes
    Public Const MinEventSizeBEATS As Double = 3 / 100

    Public Shared ReadOnly ResizeEventTolerancePixels As Integer = BriteRel.DPI.ScaleX(4)


    Public Const MinClipGain As Double = -12
    Public Const MaxClipGain As Double = 6

    Public Const MinChannelVolume As Double = -60
    Public Const MaxChannelVolume As Double = 6

End Class
