' Stand-in for VstTester.exe, the program that VSTManager's plug-in scan starts for each plug-in
' file it has not tested yet, and which the tree lacks. It runs the test in its own process, so a
' plug-in that crashes ends only the tester: the plug-in is loaded through AudioEngine's VSTFx host
' and its info (VSTFx.VST_INFO_Class) is written as XML to the file the scan reads back.
' Arguments: "<plug-in path>" "<info file>". Exit code 1 when the plug-in loaded, else 0.
Imports System.IO
Imports System.Xml.Serialization

Module VstTester
    Function Main(ByVal Args As String()) As Integer
        If Args.Length < 2 Then Return 0
        Dim Lock As New Object
        Dim Vst As New AudioEngine.VSTFx(44100, New AudioEngine.MidiClock(Lock))
        If Not Vst.LoadVST(Args(0), 0) Then
            File.Delete(Vst.TmpFilePath)
            Return 0
        End If
        Using InfoFile As Stream = File.Create(Args(1))
            Dim Serializer As New XmlSerializer(GetType(AudioEngine.VSTFx.VST_INFO_Class))
            Serializer.Serialize(InfoFile, Vst.Info)
        End Using
        Vst.Free(False)
        Return 1
    End Function
End Module
