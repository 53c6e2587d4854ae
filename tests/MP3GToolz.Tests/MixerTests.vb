Imports Xunit
Imports ZenviMex.IxneVo

' ZenviMex.IxneVo's Mixer and MixerLine on the winmm stand-in (stubs/native): one device, speakers with wave,
' microphone, CD audio, line in and synth lines, each with a volume control 0..65535.
Public Class MixerTests

    Private Shared Function Line(ByVal type As MixerLine.defComponentType) As MixerLine
        Dim result As New MixerLine
        result.ComponentType = type
        Return result
    End Function

    <Fact>
    Public Sub NewMixerListsTheDeviceLinesWithTheirNamesAndVolumeRanges()
        Dim mixer As New Mixer
        Dim lines As List(Of MixerLine) = Enumerable.Range(0, mixer.Count).Select(Function(i) mixer.Item(i)).ToList()
        Assert.Equal({"Speakers", "Wave", "Microphone", "CD Audio", "Line In", "SW Synth"}, lines.Select(Function(l) l.Name))
        Assert.All(lines, Sub(l)
                              Assert.Equal(0, l.Minimum)
                              Assert.Equal(65535, l.Maximum)
                          End Sub)
    End Sub

    <Fact>
    Public Sub MixerCountAndNameComeFromTheDevice()
        Dim mixer As New Mixer
        Assert.Equal(1, mixer.MixerCount)
        Assert.Equal("Stand-in Mixer", mixer.MixerName)
    End Sub

    ' The stand-in has device 0 only: a line or mixer on device 1 reads nothing of device 0.
    <Fact>
    Public Sub LinesOfAnotherMixerIDUseThatDevice()
        Dim wave As New MixerLine
        wave.MixerID = 1
        wave.ComponentType = MixerLine.defComponentType.MIXERLINE_COMPONENTTYPE_SRC_WAVEOUT
        Assert.Equal(-1, wave.Volume)
        Assert.Equal(1, wave.MixerID)
        Dim mixer As New Mixer
        mixer.MixerID = 1
        Assert.Equal(0, mixer.Count)
    End Sub

    <Fact>
    Public Sub VolumeSetOnALineReadsBackAndReachesTheDevice()
        Line(MixerLine.defComponentType.MIXERLINE_COMPONENTTYPE_SRC_MICROPHONE).Volume = 1234
        Assert.Equal(1234, Line(MixerLine.defComponentType.MIXERLINE_COMPONENTTYPE_SRC_MICROPHONE).Volume)
    End Sub

    ' A request beyond the control's range is set as its maximum; a line the device lacks has no
    ' name, reads -1 and refuses a volume.
    <Fact>
    Public Sub VolumeIsClampedToTheRangeAndALineTheDeviceLacksRefusesIt()
        Dim cd As MixerLine = Line(MixerLine.defComponentType.MIXERLINE_COMPONENTTYPE_SRC_COMPACTDISC)
        cd.Volume = 70000
        Assert.Equal(65535, cd.Volume)

        Dim pcSpeaker As MixerLine = Line(MixerLine.defComponentType.MIXERLINE_COMPONENTTYPE_SRC_PCSPEAKER)
        Assert.Equal("", pcSpeaker.Name)
        Assert.Equal(-1, pcSpeaker.Volume)
        Dim speakers As Integer = Line(MixerLine.defComponentType.MIXERLINE_COMPONENTTYPE_DST_SPEAKERS).Volume
        Assert.Throws(Of Exception)(Sub() pcSpeaker.Volume = 100)
        ' the refused volume reaches no other control
        Assert.Equal(speakers, Line(MixerLine.defComponentType.MIXERLINE_COMPONENTTYPE_DST_SPEAKERS).Volume)
    End Sub

End Class
