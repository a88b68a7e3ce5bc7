/*
 * Exercises a media player control: opening, transport, markers, media information, playlists,
 * recomposition, mouse events and errors. The constructor subscribes one logger to the player's
 * events and records each one in seen as its name followed by its parameters in brackets, so tests
 * compare event sequences as strings. Test media are wave files built by Wave with chosen lengths,
 * cue points and INFO texts.
 */
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Selmelin.CFCOM;
using Selmelin.WMPCE;
using Xunit;

public class MediaPlayerTests : Hosting
{
    readonly List<string> seen = new List<string>();
    readonly MediaPlayer player;

    public MediaPlayerTests()
    {
        player = Place(new MediaPlayer { Bounds = new Rectangle(10, 10, 300, 200) });
        ComEventHandler log = (s, e) => seen.Add(e.Name + "(" + string.Join(",", e.Parameters) + ")");
        player.PlayStateChange += log;
        player.OpenStateChange += log;
        player.PositionChange += log;
        player.MarkerHit += log;
        player.EndOfStream += log;
        player.Error += log;
    }

    [Fact]
    public void OpensPlaysPausesAndStopsAFile()
    {
        string file = Wave("song.wav", 2.5, new double[0], new string[0]);
        // With AutoStart off, opening leaves the player stopped.
        player.AutoStart = false;
        player.Open(file);
        Assert.Equal(6, player.OpenState);
        Assert.Equal(0, player.PlayState);
        Assert.True(player.IsDurationValid);
        Assert.Equal(2.5, player.Duration, 3);
        Assert.Equal(file, player.FileName);
        // Open raises these three events before it returns.
        Assert.Equal(new[] { "OpenStateChange(0,5)", "OpenStateChange(5,6)", "PlayStateChange(6,0)" }, seen);

        player.Play();
        Assert.Equal(2, player.PlayState);
        Until(() => player.CurrentPosition > 0.2);
        player.Pause();
        Assert.Equal(1, player.PlayState);
        double paused = player.CurrentPosition;
        System.Threading.Thread.Sleep(100);
        // The position is compared exactly after 100 ms, so a paused player must not move at all.
        Assert.Equal(paused, player.CurrentPosition);
        player.Stop();
        Assert.Equal(0, player.PlayState);
        // Skips the three events from Open and checks the next three, one for each transport call.
        Assert.Equal(new[] { "PlayStateChange(0,2)", "PlayStateChange(2,1)", "PlayStateChange(1,0)" }, seen.GetRange(3, 3));
    }

    [Fact]
    public void AnswersMarkersAndMediaInformation()
    {
        string file = Wave("talk.wav", 3, new[] { 0.5, 1.75 }, new[] { "intro", "chorus" }, "INAM", "Talk", "IART", "Ann", "ICOP", "(c) Ann");
        player.AutoStart = false;
        player.FileName = file;
        Assert.Equal(2, player.MarkerCount);
        // Markers are 1-based, in the order the cue points were written.
        Assert.Equal("chorus", player.GetMarkerName(2));
        Assert.Equal(1.75, player.GetMarkerTime(2), 3);
        Assert.Equal("Talk", player.GetMediaInfoString(8));
        Assert.Equal("Ann", player.GetMediaInfoString(9));
        Assert.Equal("(c) Ann", player.GetMediaInfoString(3));
        Assert.Equal(file, player.GetMediaInfoString(7));
        Assert.Equal("PCM", player.GetCodecDescription(0));

        // Setting the marker seeks to its time, 1.75 s, and reports the move from 0 as a
        // PositionChange.
        player.CurrentMarker = 2;
        Assert.Equal(1.75, player.CurrentPosition, 3);
        Assert.Equal(2, player.CurrentMarker);
        Assert.Equal("PositionChange(0,1.75)", seen[seen.Count - 1]);
        // Only two markers exist, so index 3 throws.
        Assert.Throws<ComException>(() => player.GetMarkerName(3));
    }

    [Fact]
    public void PlaysToTheEndPassingItsMarkers()
    {
        // AutoStart is left at its default here, so assigning FileName starts playback at once.
        player.FileName = Wave("short.wav", 0.4, new[] { 0.1 }, new[] { "tick" });
        Assert.Equal(2, player.PlayState);
        Until(() => seen.Contains("EndOfStream(0)"));
        Assert.Equal(0, player.PlayState);
        // At the end the position stays at the 0.4 s length, and the current marker is the one
        // that was passed.
        Assert.Equal(0.4, player.CurrentPosition, 3);
        Assert.Equal(1, player.CurrentMarker);
        Assert.True(seen.IndexOf("MarkerHit(1)") < seen.IndexOf("PlayStateChange(2,0)"));
    }

    [Fact]
    public void StepsThroughAPlaylist()
    {
        Wave("a.wav", 1, new double[0], new string[0]);
        Wave("b.wav", 2, new double[0], new string[0]);
        string list = Path.Combine(dir, "list.asx");
        // The hrefs are relative, and the test expects them to resolve against the playlist's
        // folder, where Wave wrote a.wav and b.wav.
        File.WriteAllText(list, "<ASX version=\"3.0\"><Entry><Ref href=\"a.wav\"/></Entry><Entry><Ref href=\"b.wav\"/></Entry></ASX>");
        player.AutoStart = false;
        player.Open(list);
        Assert.Equal(2, player.EntryCount);
        Assert.True(player.HasMultipleItems);
        Assert.Equal(1, player.GetCurrentEntry());
        player.Next();
        Assert.Equal(2, player.GetCurrentEntry());
        // Duration follows the current entry: 2 s for b.wav, then 1 s again after Previous.
        Assert.Equal(2.0, player.Duration, 3);
        player.Previous();
        Assert.Equal(1, player.GetCurrentEntry());
        Assert.Equal(1.0, player.Duration, 3);
    }

    [Fact]
    public void RecomposeKeepsTheSettings()
    {
        string file = Wave("keep.wav", 3, new[] { 1.0, 2.0 }, new[] { "one", "two" });
        player.AutoStart = false;
        player.FileName = file;
        player.BaseURL = "http://localhost/help/";
        player.Mute = true;
        player.PlayCount = 3;
        player.SendErrorEvents = true;
        player.SendMouseClickEvents = true;
        player.SendMouseMoveEvents = true;
        player.SendOpenStateChangeEvents = false;
        player.SendPlayStateChangeEvents = false;
        player.SendWarningEvents = false;
        player.ShowAudioControls = false;
        player.ShowControls = false;
        player.ShowDisplay = true;
        player.ShowGotoBar = true;
        player.ShowPositionControls = false;
        player.ShowStatusBar = false;
        player.ShowTracker = false;
        // The marker is set to 1 and then the position to 2.5, which is past the marker at 2.0, so
        // after Recompose the current marker reads 2.
        player.CurrentMarker = 1;
        player.CurrentPosition = 2.5;
        player.Volume = 40;
        var window = Hosted(player);

        player.Recompose();

        // Recompose replaces the hosted window and disposes the old one, yet every setting above
        // carries over.
        Assert.NotSame(window, Hosted(player));
        Assert.True(window.IsDisposed);
        Assert.False(player.AutoStart);
        Assert.Equal(file, player.FileName);
        Assert.Equal("http://localhost/help/", player.BaseURL);
        Assert.True(player.Mute);
        Assert.Equal(3, player.PlayCount);
        Assert.True(player.SendErrorEvents && player.SendMouseClickEvents && player.SendMouseMoveEvents);
        Assert.False(player.SendOpenStateChangeEvents || player.SendPlayStateChangeEvents || player.SendWarningEvents);
        Assert.False(player.ShowAudioControls || player.ShowControls || player.ShowPositionControls || player.ShowStatusBar || player.ShowTracker);
        Assert.True(player.ShowDisplay && player.ShowGotoBar);
        Assert.Equal(2, player.CurrentMarker);
        Assert.Equal(2.5, player.CurrentPosition, 3);
        Assert.Equal(40, player.Volume);
    }

    [Fact]
    public void MouseInputReachesTheMouseEventsWhenAskedFor()
    {
        ComEventHandler log = (s, e) => seen.Add(e.Name + "(" + string.Join(",", e.Parameters) + ")");
        player.MouseDown += log;
        player.MouseMove += log;
        var input = typeof(Control).GetMethod("OnMouseDown", BindingFlags.Instance | BindingFlags.NonPublic);
        input.Invoke(Hosted(player), new object[] { new MouseEventArgs(MouseButtons.Left, 1, 30, 40, 0) });
        // With SendMouseClickEvents off, mouse-down input raises nothing.
        Assert.Empty(seen);
        player.SendMouseClickEvents = true;
        input.Invoke(Hosted(player), new object[] { new MouseEventArgs(MouseButtons.Right, 1, 30, 40, 0) });
        Assert.Equal(new[] { "MouseDown(2,0,30,40)" }, seen);
    }

    [Fact]
    public void AMissingFileRaisesError()
    {
        player.SendErrorEvents = true;
        // Opening a missing file does not throw; the failure shows up as HasError, the Error event
        // and an open state of 0.
        player.Open(Path.Combine(dir, "none.wav"));
        Assert.True(player.HasError);
        Assert.Contains("none.wav", player.ErrorDescription);
        Assert.Contains("Error()", seen);
        Assert.Equal(0, player.OpenState);
        Assert.Throws<ComException>(() => player.Play());
        // A volume of 101 is rejected with ComException, while RecomposeKeepsTheSettings sets 40
        // without error.
        Assert.Throws<ComException>(() => player.Volume = 101);
    }
}
