/*
 * Wraps an XACT audio engine loaded with one sound bank and three wave banks, and plays named cues
 * from that sound bank. Music and briefings each hold a single cue that is stopped before a new
 * one starts. Effects and voices are kept in lists, and Update removes cues that have finished.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Audio;

namespace TEA
{
    public class Sound
    {
        public AudioEngine audio_engine;
        public WaveBank bgmusic;
        public WaveBank soundfx;
        public WaveBank voice;
        public SoundBank sound_bank;
        public AudioListener listener = new AudioListener();
        public AudioEmitter emitter = new AudioEmitter();

        public Cue bgm;
        public List<Cue> sfx;
        public Cue briefing;
        public List<Cue> voices;
        /// <summary>
        /// The cap PlaySfx checks against the number of effect cues held at once.
        /// </summary>
        public int maxSfx;

        public Sound()
        {
            audio_engine = new AudioEngine("Content\\Audio\\Music_Archive.xgs");
            sound_bank = new SoundBank(audio_engine, "Content\\Audio\\Sound.xsb");
            bgmusic = new WaveBank(audio_engine, "Content\\Audio\\BGM.xwb");
            soundfx = new WaveBank(audio_engine, "Content\\Audio\\SFX.xwb");
            voice = new WaveBank(audio_engine, "Content\\Audio\\Voice.xwb");
            sfx = new List<Cue>();
            voices = new List<Cue>();
            maxSfx = 10;
        }

        public void Update(GameTime gametime)
        {
            for(int i = 0; i < sfx.Count; i ++)
            {
                // Removing finished cues is what frees room under maxSfx for PlaySfx.
                if(!sfx[i].IsPlaying)
                {
                    sfx.Remove(sfx[i]);
                }
            }
            for(int i = 0; i < voices.Count; i ++)
            {
                if (!voices[i].IsPlaying)
                {
                    voices.Remove(voices[i]);
                }
            }
        }

        public void Load(String first_song)
        {

        }

        public void PlayMusic(String song_name)
        {
            StopMusic();

            bgm = sound_bank.GetCue(song_name);
            // Sets the cue variable named Distance to 0 before playback starts.
            bgm.SetVariable("Distance", 0);
            bgm.Play();
        }

        public void SoftenMusic()
        {
            // Pauses rather than lowering the volume, and UnSoftenMusic resumes the same cue.
            // Both, like PauseMusic, need a current bgm cue.
            bgm.Pause();

        }

        public void UnSoftenMusic()
        {
            bgm.Resume();
        }

        public void StopMusic()
        {            
            // The empty catch lets this run with no cue playing. With bgm null, the Stop call
            // throws, the exception is dropped and the engine update is skipped.
            try
            {
                bgm.Stop(AudioStopOptions.Immediate);
                bgm = null;
                audio_engine.Update();
            }
            catch { }
        }

        public void PauseMusic()
        {
            bgm.Pause();
        }


        public void PlaySfx(String song_name)
        {
            // A new effect starts only while the list holds maxSfx or fewer cues; otherwise the
            // request is dropped without notice.
            if (sfx.Count <= maxSfx)
            {
                sfx.Add(sound_bank.GetCue(song_name));
                sfx[sfx.Count - 1].Play();
            }
        }

        public void PlayVoice(String song_name)
        {
            // Voices have no cap, so each call adds a cue.
            voices.Add(sound_bank.GetCue(song_name));
            voices[voices.Count - 1].Play();
        }

        public void PlayBriefing(String song_name)
        {
            // Only one briefing plays at a time; StopBriefing handles the briefing cue the same
            // way StopMusic handles the music cue.
            StopBriefing();
            briefing = sound_bank.GetCue(song_name);
            briefing.Play();
        }

        public void StopBriefing()
        {
            try
            {
                briefing.Stop(AudioStopOptions.Immediate);
                briefing = null;
                audio_engine.Update();
            }
            catch { }
        }
    }
}
