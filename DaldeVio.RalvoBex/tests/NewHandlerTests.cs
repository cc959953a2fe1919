/*
 * Tests NewHandler on an MK2 against a logging MidiOut. A pressed pad or MC button must be echoed
 * at the handler's velocity and its editor button painted and tagged. A release must change
 * nothing, and LED_Flush must clear each light once. The last theory lights every pad and MC
 * button through keyLEDAssist_LEDConverter for each model, with and without custom mode, and
 * requires LaunchpadFunctions to map every message back to the same button.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using NAudio.Midi;
using Xunit;

namespace DaldeVio.RalvoBex.keyLEDAssistant.Tests
{
    public class NewHandlerTests
    {
        /// <summary>
        /// Builds the names the tests read back: lededit_ plus row and column digits for pads, and
        /// lededit_mc plus 1-32 for MC buttons.
        /// </summary>
        private static Dictionary<string, Button> EditorButtons()
        {
            var buttons = new Dictionary<string, Button>();
            for (int x = 1; x <= 8; x++)
                for (int y = 1; y <= 8; y++)
                    buttons["lededit_" + x + y] = new Button();
            for (int mc = 1; mc <= 32; mc++)
                buttons["lededit_mc" + mc] = new Button();
            return buttons;
        }

        private static NewHandler Handler(Dictionary<string, Button> buttons, DeviceLog log, int velocity)
        {
            return new NewHandler(ref buttons, velocity, ref log.Device, NewHandler.LaunchpadType.LaunchpadMK2);
        }

        [Fact]
        public void DoAssist_PaintsAndLightsThePressedPad()
        {
            var buttons = EditorButtons();
            using (var log = new DeviceLog())
            {
                var handler = Handler(buttons, log, 5);
                // 0x055190 unpacks to status 0x90, note 0x51 = 81 and velocity 5. On the MK2, note
                // 81 is 10 * (9 - 1) + 1, which is pad (1,1), and velocity 5 is palette colour
                // FE0A00.
                handler.DoAssist(new MidiInMessageEventArgs(0x055190, 0));
                Assert.Equal(new[] { "90 51 05" }, log.Lines());
            }
            Assert.Equal(Color.FromArgb(0xFE, 0x0A, 0x00).ToArgb(), buttons["lededit_11"].BackColor.ToArgb());
            Assert.Equal("v;5", buttons["lededit_11"].Tag);
        }

        [Fact]
        public void DoAssist_PaintsAndLightsAnMCButtonSentAsControlChange()
        {
            var buttons = EditorButtons();
            using (var log = new DeviceLog())
            {
                // Control change 0x6A = 106 is MK2 MC 3 (103 + 3). The echo and the colour use the
                // handler's velocity 72 (0x48, palette FF0A00), not the incoming 127.
                Handler(buttons, log, 72).DoAssist(new MidiInMessageEventArgs(0x7F6AB0, 0));
                Assert.Equal(new[] { "B0 6A 48" }, log.Lines());
            }
            Assert.Equal(ColorTranslator.FromHtml("#FF0A00").ToArgb(), buttons["lededit_mc3"].BackColor.ToArgb());
            Assert.Equal("v;72", buttons["lededit_mc3"].Tag);
        }

        [Fact]
        public void DoAssist_IgnoresAReleasedPad()
        {
            var buttons = EditorButtons();
            using (var log = new DeviceLog())
            {
                // A note-on with velocity 0 is a release, so neither the device nor any button
                // changes.
                Handler(buttons, log, 5).DoAssist(new MidiInMessageEventArgs(0x005190, 0));
                Assert.Empty(log.Lines());
            }
            Assert.All(buttons.Values, button => Assert.Null(button.Tag));
        }

        [Fact]
        public void LED_Flush_ClearsEveryPadAndMCButton()
        {
            using (var log = new DeviceLog())
            {
                Handler(EditorButtons(), log, 5).LED_Flush();
                var lines = log.Lines();
                // The MK2 has 64 pads and 16 MC buttons, and distinct lines show each one got its
                // own message at velocity 0.
                Assert.Equal(64 + 16, lines.Length);
                Assert.All(lines, line => Assert.EndsWith(" 00", line));
                Assert.Equal(64 + 16, lines.Distinct().Count());
            }
        }

        [Fact]
        public void GetVersion_AndCustomModeFromEitherFlag()
        {
            var buttons = EditorButtons();
            MidiOut device = null;
            var handler = new NewHandler(ref buttons, 5, ref device, NewHandler.LaunchpadType.LaunchpadX, false, true);
            Assert.Equal(new Version(2, 3, 0, 0), NewHandler.GetVersion());
            // The fifth argument is false, so IsCustomMode is true here only through IsLegacyMode,
            // and clearing that flag turns it off.
            Assert.True(handler.IsCustomMode);
            handler.IsLegacyMode = false;
            Assert.False(handler.IsCustomMode);
        }

        public static IEnumerable<object[]> Models()
        {
            foreach (NewHandler.LaunchpadType launchpad in Enum.GetValues(typeof(NewHandler.LaunchpadType)))
            {
                yield return new object[] { launchpad, false };
                yield return new object[] { launchpad, true };
            }
        }

        [Theory]
        [MemberData(nameof(Models))]
        public void EveryLitButtonReadsBackAsItself(NewHandler.LaunchpadType launchpad, bool isCustomMode)
        {
            var lp = (LaunchpadFunctions.Launchpad)launchpad;
            // This is how many MC numbers MC_GetNumber gives each model; later MC numbers send
            // nothing, so they are left out of the expected list.
            int mcCount = launchpad == NewHandler.LaunchpadType.MidiFighter ? 0 : launchpad == NewHandler.LaunchpadType.LaunchpadPro ? 32 : 16;
            using (var log = new DeviceLog())
            {
                var lit = new List<Point>();
                for (int x = 1; x <= 8; x++)
                    for (int y = 1; y <= 8; y++)
                    {
                        keyLEDAssist_LEDConverter.LED_ON(new Point(x, y), 3, ref log.Device, launchpad, isCustomMode);
                        lit.Add(new Point(x, y));
                    }
                for (int mc = 1; mc <= 32; mc++)
                {
                    keyLEDAssist_LEDConverter.LEDON_MC(mc, 3, ref log.Device, launchpad, isCustomMode);
                    if (mc <= mcCount)
                        lit.Add(new Point(-1, mc));
                }

                var readBack = log.Lines().Select(line =>
                {
                    var bytes = line.Split(' ').Select(b => Convert.ToInt32(b, 16)).ToArray();
                    Assert.Equal(3, bytes[2]);
                    // MC 1-8 go out as control change and read back through MC_GetKey. Every other
                    // message must be a note-on, including MC 9 and up, which GetKey has to return
                    // as (-1, mc).
                    if (bytes[0] == 0xB0)
                        return new Point(-1, LaunchpadFunctions.MC_GetKey(lp, bytes[1], NewHandler.CommandCode.ControlChange, isCustomMode));
                    Assert.Equal(0x90, bytes[0]);
                    return LaunchpadFunctions.GetKey(lp, bytes[1], isCustomMode);
                });
                Assert.Equal(lit, readBack);
            }
        }
    }
}
