// STAND-IN: the Windows speech component (COM class "SplashSAPILib.SAPI5") that 008's interop wraps
// can't be had. This class takes its ProgId, so Splash's CreateObject finds it unchanged, and speaks
// with espeak-ng: aloud, or into numbered .wav files in the folder named by the environment variable
// SPLASH_SPEECH_FOLDER when that is set (for machines without sound). Without espeak-ng it is silent.
// Only the members Splash calls do work; the others are silent.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using SplashSAPILib;

namespace SplashSAPI
{
    [ComVisible(true)]
    [ProgId("SplashSAPILib.SAPI5")]
    public class SAPI5 : ISAPI5
    {
        const string Program = "espeak-ng";
        static int g_file;
        List<string[]> m_voices;     // language, name
        int m_voice = -1, m_volume = 100, m_pitch, m_speed;
        Process m_speaking;

        List<string[]> Voices
        {
            get
            {
                if (m_voices == null)
                {
                    m_voices = new List<string[]>();
                    // "Pty Language Age/Gender VoiceName File Other Languages", one voice a line
                    foreach (string line in Run("--voices").Split('\n').Skip(1))
                    {
                        string[] parts = line.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                        if (parts.Length >= 4) m_voices.Add(new[] { parts[1], parts[3].Replace('_', ' ') });
                    }
                }
                return m_voices;
            }
        }

        public int VoiceCount() => Voices.Count;
        public string VoiceName(int nIndex) => Voices[nIndex][1];
        public void SelectVoice(int nIndex) => m_voice = nIndex;
        public void SetVolume(int nVolume) => m_volume = nVolume;        // 0 to 100
        public void SetPitch(int nPitch) => m_pitch = nPitch;            // -10 to 10
        public void SetSpeed(int nSpeed) => m_speed = nSpeed;            // -10 to 10

        public void Stop()
        {
            try { if (m_speaking != null && !m_speaking.HasExited) m_speaking.Kill(); }
            catch (InvalidOperationException) { }
            m_speaking = null;
        }

        public void Speak(string strText)
        {
            Stop();
            string folder = Environment.GetEnvironmentVariable("SPLASH_SPEECH_FOLDER");
            string file = null;
            if (!string.IsNullOrEmpty(folder))
            {
                Directory.CreateDirectory(folder);
                file = Path.Combine(folder, "speech" + Interlocked.Increment(ref g_file).ToString("0000") + ".wav");
            }
            m_speaking = Start(strText, file);
        }

        public void SpeakBlocking(string strText)
        {
            Speak(strText);
            m_speaking?.WaitForExit();
        }

        public void SpeakToFile(string strText, string strFile) => Start(strText, strFile)?.WaitForExit();

        public string Voice409(int nIndex) => "";
        public void SelectCepstral(int nIndex, string szA, string szB, string szC) { }
        public void ResetList() => m_voices = null;
        public string GetStringInfo(int nIndex, string pKey) => "";

        Process Start(string strText, string strFile)
        {
            // espeak-ng: amplitude 0-200, pitch 0-99, words a minute 80 and up
            string args = "-a " + (m_volume * 2) + " -p " + (50 + m_pitch * 5) + " -s " + (175 + m_speed * 15);
            if (m_voice >= 0 && m_voice < Voices.Count) args += " -v " + Voices[m_voice][0];
            if (strFile != null) args += " -w \"" + strFile + "\"";
            args += " \"" + strText.Replace("\\", "\\\\").Replace("\"", "\\\"") + "\"";
            try { return Process.Start(new ProcessStartInfo(Program, args) { UseShellExecute = false, CreateNoWindow = true }); }
            catch (Exception) { return null; }      // no espeak-ng: silent
        }

        static string Run(string args)
        {
            try
            {
                var info = new ProcessStartInfo(Program, args) { UseShellExecute = false, RedirectStandardOutput = true, CreateNoWindow = true };
                using (Process process = Process.Start(info))
                {
                    string text = process.StandardOutput.ReadToEnd();
                    process.WaitForExit();
                    return text;
                }
            }
            catch (Exception) { return ""; }
        }
    }
}
