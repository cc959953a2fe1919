/*
 * Works out the MIDI note or controller number that lights a pad or MC button on each Launchpad
 * model, and sends it at a chosen velocity on channel 1. LED_ON computes the number from the pad's
 * grid position alone. LEDON_MC asks MC_GetNumber for the number, then sends control change for MC
 * 1-8 and note-on for the rest. Custom mode changes the numbers on some models only, so every
 * mapping takes the model and the flag together.
 */
using NAudio.Midi;
using System.Drawing;

namespace DaldeVio.RalvoBex
{
    namespace keyLEDAssistant
    {
        /// <summary>
        /// Turns the editor's buttons back into the MIDI messages that light them on the Launchpad:
        /// the inverse of LaunchpadFunctions.GetKey and MC_GetKey.
        /// </summary>
        public class keyLEDAssist_LEDConverter
        {
            /// <summary>
            /// The cast converts by numeric value, so NewHandler.LaunchpadType and
            /// LaunchpadFunctions.Launchpad must give each model the same number.
            /// </summary>
            public static int MC_GetKey(int pitch, NewHandler.LaunchpadType launchpad, NewHandler.CommandCode commandCode, bool isCustomMode)
            {
                return LaunchpadFunctions.MC_GetKey((LaunchpadFunctions.Launchpad)launchpad, pitch, commandCode, isCustomMode);
            }

            public static void LED_ON(Point pad, int velocity, ref MidiOut outputDevice, NewHandler.LaunchpadType launchpad, bool isCustomMode)
            {
                // X picks the row and Y the column. In the MK2 layout pad (1,1) is note 81 and
                // (8,8) is 18; on the S (1,1) is 0 and (8,8) is 119; in the drum-rack layout (1,1)
                // is 64, (1,5) is 96 and (8,1) is 36.
                int note;
                if (launchpad == NewHandler.LaunchpadType.LaunchpadS)
                    note = (pad.X - 1) * 16 + (pad.Y - 1);
                else if (launchpad == NewHandler.LaunchpadType.MidiFighter | isCustomMode & launchpad != NewHandler.LaunchpadType.LaunchpadMK2)
                    note = pad.Y <= 4 ? -4 * pad.X + pad.Y + 67 : -4 * pad.X + pad.Y + 95; // Drum Rack Layout
                else
                    note = 10 * (9 - pad.X) + pad.Y;
                outputDevice.Send(MidiMessage.StartNote(note, velocity, 1).RawData);
            }

            public static void LEDON_MC(int mc, int velocity, ref MidiOut outputDevice, NewHandler.LaunchpadType launchpad, bool isCustomMode)
            {
                int number = MC_GetNumber(mc, launchpad, isCustomMode);
                // A model without this MC button gets no message at all.
                if (number == -1)
                    return;
                if (mc <= 8)
                    outputDevice.Send(MidiMessage.ChangeControl(number, velocity, 1).RawData);
                else
                    outputDevice.Send(MidiMessage.StartNote(number, velocity, 1).RawData);
            }

            /// <summary>
            /// The number that MC_GetKey reads as this MC button, or -1 where the model lacks it.
            /// MC 1-8 is the top row, 9-16 the right column, 17-32 (Pro only) the bottom row and the left column.
            /// </summary>
            private static int MC_GetNumber(int mc, NewHandler.LaunchpadType launchpad, bool isCustomMode)
            {
                bool topRow = mc >= 1 && mc <= 8;
                bool rightColumn = mc >= 9 && mc <= 16;
                // The guarded Pro and X cases must stay above the unguarded ones, or those would
                // match first. For example, MK2 MC 3 is 106 and MC 9 is 89, S MC 9 is 8, Pro
                // custom MC 17 is 123, and Pro MC 25 is 10. MidiFighter has no case and always
                // gets -1, and so does any number past 16 on every model except the Pro.
                switch (launchpad)
                {
                    case NewHandler.LaunchpadType.LaunchpadS:
                        {
                            if (topRow)
                                return mc + 103;
                            if (rightColumn)
                                return (mc - 9) * 16 + 8;
                            break;
                        }
                    case NewHandler.LaunchpadType.LaunchpadMK2:
                        {
                            if (topRow)
                                return mc + 103;
                            if (rightColumn)
                                return (17 - mc) * 10 + 9;
                            break;
                        }
                    case NewHandler.LaunchpadType.LaunchpadPro when isCustomMode:
                        {
                            if (topRow)
                                return mc + 27;
                            if (rightColumn)
                                return mc + 91;
                            if (mc >= 17 && mc <= 32)
                                return 140 - mc;
                            break;
                        }
                    case NewHandler.LaunchpadType.LaunchpadX when isCustomMode:
                        {
                            if (topRow)
                                return mc + 90;
                            if (rightColumn)
                                return mc + 91;
                            break;
                        }
                    case NewHandler.LaunchpadType.LaunchpadPro:
                    case NewHandler.LaunchpadType.LaunchpadX:
                        {
                            if (topRow)
                                return mc + 90;
                            if (rightColumn)
                                return (17 - mc) * 10 + 9;
                            if (launchpad == NewHandler.LaunchpadType.LaunchpadPro && mc >= 17 && mc <= 24)
                                return mc - 16;
                            if (launchpad == NewHandler.LaunchpadType.LaunchpadPro && mc >= 25 && mc <= 32)
                                return (mc - 24) * 10;
                            break;
                        }
                }

                return -1;
            }
        }
    }
}
