using System;
using System.IO;
using NAudio.Midi;
using Xunit;

// The stand-in device's log is named by one environment variable, so the tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DaldeVio.RalvoBex.keyLEDAssistant.Tests
{
    /// <summary>
    /// Opens MidiOut(0) on the winmm stand-in with a log file of its own, and reads back the
    /// messages that reached the device, one line of hex bytes each.
    /// </summary>
    internal sealed class DeviceLog : IDisposable
    {
        private readonly string path = Path.GetTempFileName();
        public MidiOut Device;

        public DeviceLog()
        {
            Environment.SetEnvironmentVariable("MIDI_OUT_LOG", path);
            Device = new MidiOut(0);
        }

        public string[] Lines()
        {
            return File.ReadAllLines(path);
        }

        public void Dispose()
        {
            Device.Dispose();
            File.Delete(path);
        }
    }
}
