/*
 * Tests the older Handler in three ways. A control-change press must paint and record the matching
 * pad in two work modes, and every pad lit through SendMidiSig must read back through RecvMidiSig
 * from its logged note number. Frames must also be added, read and removed in order. Two tests
 * pass a null MidiOut, so the paths they reach must work without a device.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using NAudio.Midi;
using Xunit;

#pragma warning disable CS0618 // Handler is kept for the callers that still use it.
namespace DaldeVio.RalvoBex.keyLEDAssistant.Tests
{
    public class HandlerTests
    {
        [Theory]
        [InlineData(Handler.keyLEDAssistantWorkMode.FullPadMode)]
        [InlineData(Handler.keyLEDAssistantWorkMode.FunctionButtonMode2)]
        public void DoAssist_PaintsAndRecordsThePressedButton(Handler.keyLEDAssistantWorkMode mode)
        {
            var buttons = new Dictionary<string, Button> { { "12", new Button() } };
            MidiOut device = null;
            var handler = new Handler(ref buttons, ref device, Handler.LaunchpadType.LaunchpadMK2);
            handler.NowColor = new Handler.AssistantButtonValue(true, Color.Lime, 21);
            handler.NowbuttonColors = new Handler.AssistantButtonValue[9, 9];
            handler.NowMode = mode;

            // Controller 82 must map to pad (1,2) in both modes. Button "12" takes NowColor's
            // colour, and NowbuttonColors[1, 2] takes its velocity, since the 9 by 9 array is
            // indexed from 1.
            handler.DoAssist(new ControlChangeEvent(0, 1, (MidiController)82, 127), MidiCommandCode.ControlChange);

            Assert.Equal(Color.Lime, buttons["12"].BackColor);
            Assert.Equal(21, handler.NowbuttonColors[1, 2].Velocity);
        }

        [Theory]
        [InlineData(Handler.LaunchpadType.LaunchpadS)]
        [InlineData(Handler.LaunchpadType.LaunchpadMK2)]
        [InlineData(Handler.LaunchpadType.LaunchpadPro)]
        [InlineData(Handler.LaunchpadType.MidiFighter)]
        public void SendMidiSig_ReadsBackThroughRecvMidiSig(Handler.LaunchpadType launchpad)
        {
            var buttons = new Dictionary<string, Button>();
            using (var log = new DeviceLog())
            {
                var handler = new Handler(ref buttons, ref log.Device, launchpad);
                var sent = new List<Point>();
                for (int x = 1; x <= 8; x++)
                    for (int y = 1; y <= 8; y++)
                    {
                        handler.SendMidiSig(x, y, 5);
                        sent.Add(new Point(x, y));
                    }

                // Each log line is status, note and velocity in hex, so field 1 is the note, and
                // the points must come back in the order they were sent.
                Assert.Equal(sent, log.Lines().Select(line => handler.RecvMidiSig(Convert.ToInt32(line.Split(' ')[1], 16))));
                Assert.All(log.Lines(), line => Assert.EndsWith(" 05", line));
            }
        }

        [Fact]
        public void Frames_AreAddedReadAndRemoved()
        {
            var buttons = new Dictionary<string, Button>();
            MidiOut device = null;
            var handler = new Handler(ref buttons, ref device, Handler.LaunchpadType.LaunchpadPro);
            var first = new Handler.AssistantButtonValue[9, 9];
            var second = new Handler.AssistantButtonValue[9, 9];
            first[1, 2] = new Handler.AssistantButtonValue(true, Color.Lime, 21);
            handler.AddFrame(first);
            handler.NowbuttonColors = second;
            handler.AddFrame();
            second[1, 2] = first[1, 2];

            Assert.Same(first, handler.ReadFrame(0));
            // Slot 1 stays empty even though second[1, 2] was set after AddFrame(), so AddFrame()
            // must store a copy of NowbuttonColors. ReadFrame(0) being the same object shows that
            // AddFrame(first) stores the array itself.
            Assert.Null(handler.ReadFrame(1)[1, 2]);
            handler.RemoveFrame(0);
            // Removing frame 0 shifts the stored copy down to index 0.
            Assert.Null(handler.ReadFrame(0)[1, 2]);
            Assert.Single(handler.keyLEDFrames);
        }
    }
}
