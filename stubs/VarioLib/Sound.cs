// Stand-in for the device library VarioLib (the note-taker's own hardware library, which can't be had here).
// This file: sound, MP3 and the vibration motor. With no speaker or motor here each prints one line saying what it
// would play or vibrate; a sound counts as played right after, and its end is reported from another thread, as the
// device's player reports it.
using System;
using System.Threading;

namespace VarioLib
{
    /// <summary>Shared by both players: plays, pauses, resumes and ends one file.</summary>
    internal sealed class Playback
    {
        internal enum Step { Play, Pause, Resume, Stop }

        readonly string what;
        readonly Action<Step> report;
        Step state = Step.Stop;
        bool loop;

        internal Playback(string what, Action<Step> report)
        {
            this.what = what;
            this.report = report;
        }

        internal void Play(string file, bool loop)
        {
            lock (this) { state = Step.Play; this.loop = loop; }
            Host.Line(what + ": play " + file + (loop ? " (repeated)" : ""));
            report(Step.Play);
            Finish();
        }

        void Finish()
        {
            ThreadPool.QueueUserWorkItem(delegate { lock (this) if (loop || state != Step.Play) return; Change(Step.Stop, null); });
        }

        internal void Change(Step to, string line)
        {
            lock (this)
            {
                if (state == Step.Stop || (to == Step.Pause && state != Step.Play) || (to == Step.Resume && state != Step.Pause)) return;
                state = to;
            }
            if (line != null) Host.Line(what + ": " + line);
            report(to);
            if (to == Step.Resume) Finish();
        }
    }

    public class SoundPlayer
    {
        public delegate void PlayerEventHandler();

        public event PlayerEventHandler OnPlayBegin, OnPaused, OnResume, OnPlayComplete;

        readonly Playback playback;

        public SoundPlayer()
        {
            playback = new Playback("sound", delegate (Playback.Step s)
            {
                PlayerEventHandler h = s == Playback.Step.Play ? OnPlayBegin : s == Playback.Step.Pause ? OnPaused : s == Playback.Step.Resume ? OnResume : OnPlayComplete;
                h?.Invoke();
            });
        }

        public double Volume { get; set; } = 100;

        public void Play(string file, bool loop) { playback.Play(file, loop); }

        public void Pause() { playback.Change(Playback.Step.Pause, "pause"); }

        public void Resume() { playback.Change(Playback.Step.Resume, "resume"); }

        public void Stop() { playback.Change(Playback.Step.Stop, "stop"); }
    }

    public class Mp3PlayerEx
    {
        public enum PlayerState { eMP3Play, eMP3Pause, eMP3Stop }
        public enum PlayerError { CannotStartPlayback }

        public struct Range { public int nMin, nMax; }

        public struct Info { public int nBitrate, nChannels, nDuration, nFrequency; }

        public delegate void OnPlayerErrorEventHandler(PlayerError err);
        public delegate void OnStateChangedEventHandler(PlayerState nState);
        public delegate void OnInfoAvailableEventHandler(Info oInfo);
        public delegate void OnTimeCodeEventHandler(int nSecs, int nTime);

        public event OnPlayerErrorEventHandler OnPlayerError;
        public event OnStateChangedEventHandler OnStateChanged;
        public event OnInfoAvailableEventHandler OnInfoAvailable;
        public event OnTimeCodeEventHandler OnTimeCode;

        readonly Playback playback;

        public Mp3PlayerEx()
        {
            playback = new Playback("mp3", delegate (Playback.Step s)
            {
                OnStateChanged?.Invoke(s == Playback.Step.Pause ? PlayerState.eMP3Pause : s == Playback.Step.Stop ? PlayerState.eMP3Stop : PlayerState.eMP3Play);
            });
        }

        public Range VolumeRange { get { return new Range { nMin = 0, nMax = 100 }; } }

        public Range BalanceRange { get { return new Range { nMin = -10, nMax = 10 }; } }

        public int Volume { get; set; } = 100;

        public int Balance { get; set; }

        public bool Eq { get; set; }

        public void SetEqBands(int[] bands)
        {
            Host.Line("mp3: equalizer " + string.Join(",", bands));
        }

        /// <summary>A file that is not there can't be played: reported as CannotStartPlayback, and the player stops.</summary>
        public void Play(string file)
        {
            if (System.IO.File.Exists(file)) { playback.Play(file, false); return; }
            OnPlayerError?.Invoke(PlayerError.CannotStartPlayback);
            OnStateChanged?.Invoke(PlayerState.eMP3Stop);
        }

        public void Pause() { playback.Change(Playback.Step.Pause, "pause"); }

        public void Resume() { playback.Change(Playback.Step.Resume, "resume"); }

        public void Stop() { playback.Change(Playback.Step.Stop, "stop"); }

        public void SeekToTime(int sec)
        {
            Host.Line("mp3: seek to " + sec + " s");
        }
    }

    public static class Motor
    {
        public static void Vibrate(int ms, bool background)
        {
            Host.Line("vibrate: " + ms + " ms");
        }

        public static void Vibrate(int[] pattern, bool background)
        {
            Host.Line("vibrate: " + string.Join(",", pattern) + " ms");
        }
    }
}
