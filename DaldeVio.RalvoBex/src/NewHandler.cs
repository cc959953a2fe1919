/*
 * Lights the pad or side button a Launchpad reports and mirrors the chosen velocity onto matching
 * Windows Forms buttons. DoAssist reads a note-on or control-change event and asks
 * keyLEDAssist_LEDConverter.MC_GetKey whether it is a side button. If not, it decodes a pad point
 * with LaunchpadFunctions.GetKey. It then calls LED_ON and sets the button's BackColor and Tag.
 * The velocity and control dictionary are readonly, while Launchpad, IsCFW and IsLegacyMode can
 * change between events and are read on every call. LED_Flush sends velocity 0 to 64 pads and MC 1
 * to 32.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Windows.Forms;
using UKLE.DaldeVio.Unitor;
namespace DaldeVio.RalvoBex
{
    namespace keyLEDAssistant
    {
        public class NewHandler
        {




            /// <summary>
            /// Keys are "lededit_" plus X and Y digits for pads and "lededit_mc" plus the number
            /// for side buttons; a missing key makes the indexer throw KeyNotFoundException.
            /// </summary>
            private readonly Dictionary<string, Button> lededit_ctrl;

            /// <summary>
            /// -1 turns note-on handling off; any value outside 0 to 127 paints nothing.
            /// </summary>
            private readonly int _selectedVelocity;
            /// <summary>
            /// Not readonly because it is passed by ref to the converter calls, which a readonly
            /// field cannot be outside the constructor.
            /// </summary>
            private NAudio.Midi.MidiOut _outputDevice;

            /// <summary>
            /// Cast by value to LaunchpadFunctions.Launchpad, so the order maps LaunchpadS to S,
            /// MidiFighter to MF64 and LaunchpadX to X.
            /// </summary>
            public enum LaunchpadType { LaunchpadS, LaunchpadMK2, LaunchpadPro, MidiFighter, LaunchpadX }

            private LaunchpadType _Launchpad;

            public LaunchpadType Launchpad
            {
                get
                {
                    return _Launchpad;
                }

                set
                {
                    _Launchpad = value;
                }
            }

            private bool _IsCFW;
            private bool _IsLegacyMode;
            public bool IsCFW
            {
                get
                {
                    return _IsCFW;
                }

                set
                {
                    _IsCFW = value;
                }
            }

            public bool IsLegacyMode
            {
                get
                {
                    return _IsLegacyMode;
                }

                set
                {
                    _IsLegacyMode = value;
                }
            }

            /// <summary>
            /// True when either flag is set; this is the custom-mode value passed to every
            /// converter call.
            /// </summary>
            public bool IsCustomMode
            {
                get
                {
                    return IsCFW | IsLegacyMode;
                }
            }

            public static Version GetVersion()
            {
                return new Version("2.3.0.0");
            }


            [SuppressMessage("ReadOnly", "Microsoft.Security:CA2104:DoNotDeclareReadOnlyMutableReferenceTypes")]
            public NewHandler(ref Dictionary<string, Button> lededit_ctrl, int selectedvelocity, ref NAudio.Midi.MidiOut outputDevice, LaunchpadType launchpad)
            {
                this.lededit_ctrl = lededit_ctrl;
                _selectedVelocity = selectedvelocity;
                _outputDevice = outputDevice;
                Launchpad = launchpad;
                IsCFW = false;
                IsLegacyMode = false;
            }

            [SuppressMessage("ReadOnly", "Microsoft.Security:CA2104:DoNotDeclareReadOnlyMutableReferenceTypes")]
            public NewHandler(ref Dictionary<string, Button> lededit_ctrl, int selectedvelocity, ref NAudio.Midi.MidiOut outputDevice, LaunchpadType launchpad, bool isCFW, bool isLegacyMode)
            {
                this.lededit_ctrl = lededit_ctrl;
                _selectedVelocity = selectedvelocity;
                _outputDevice = outputDevice;
                Launchpad = launchpad;
                IsCFW = isCFW;
                IsLegacyMode = isLegacyMode;
            }

            public void DoAssist(NAudio.Midi.MidiInMessageEventArgs e)
            {
                DoAssist(e.MidiEvent);
            }



            public void DoAssist(NAudio.Midi.MidiEvent midiEvent)
            {
                if (midiEvent.CommandCode == NAudio.Midi.MidiCommandCode.NoteOn)
                {
                    NAudio.Midi.NoteEvent note = (NAudio.Midi.NoteEvent)midiEvent;
                    // A note-on with velocity 0 acts as a release and is skipped.
                    if (note.Velocity == 0 | _selectedVelocity == -1)
                        return;
                    // Side buttons are checked first; only a -1 here falls through to pad
                    // decoding.
                    if (keyLEDAssist_LEDConverter.MC_GetKey(note.NoteNumber, Launchpad, CommandCode.NoteOn, IsCustomMode) == -1)
                    {
                        Point pad = LaunchpadFunctions.GetKey((LaunchpadFunctions.Launchpad)Launchpad, note.NoteNumber, IsCustomMode);
                        if (_selectedVelocity >= 0 & _selectedVelocity <= 127)
                        {
                            LED_ON(pad.X, pad.Y, _selectedVelocity);
                            // Pad X = 3, Y = 4 gives key "lededit_34"; the Tag becomes "v;" plus
                            // the velocity, e.g. "v;5".
                            lededit_ctrl["lededit_" + Conversions.ToString(pad.X) + Conversions.ToString(pad.Y)].BackColor =
                                ColorTranslator.FromHtml("#" + ColorLibrary.Velo2HTML(Conversions.ToString(_selectedVelocity)));
                            lededit_ctrl["lededit_" + Conversions.ToString(pad.X) + Conversions.ToString(pad.Y)].Tag = "v;" + Conversions.ToString(_selectedVelocity);
                        }
                    }
                    else
                    {
                        // Same call as the check above, repeated to get the number.
                        int Requested_Y = keyLEDAssist_LEDConverter.MC_GetKey(note.NoteNumber, Launchpad, CommandCode.NoteOn, IsCustomMode);
                        if (_selectedVelocity >= 0 & _selectedVelocity <= 127)
                        {
                            LED_ON(-1, Requested_Y, _selectedVelocity);
                            lededit_ctrl["lededit_mc" + Conversions.ToString(Requested_Y)].BackColor =
                                ColorTranslator.FromHtml("#" + ColorLibrary.Velo2HTML(Conversions.ToString(_selectedVelocity)));
                            lededit_ctrl["lededit_mc" + Conversions.ToString(Requested_Y)].Tag = "v;" + Conversions.ToString(_selectedVelocity);
                        }
                    }
                }
                else if (midiEvent.CommandCode == NAudio.Midi.MidiCommandCode.ControlChange)
                {
                    NAudio.Midi.ControlChangeEvent controlChange = (NAudio.Midi.ControlChangeEvent)midiEvent;
                    int pitch = (int)controlChange.Controller;
                    int velo = controlChange.ControllerValue;
                    // Controller value 0 is ignored; a selected velocity of -1 here just fails the
                    // range check below.
                    if (velo > 0)
                    {
                        // pitch is reused to hold the MC number; -1 means the controller is not a
                        // side button and nothing happens.
                        pitch = keyLEDAssist_LEDConverter.MC_GetKey(pitch, Launchpad, CommandCode.ControlChange, IsCustomMode);
                        if (_selectedVelocity >= 0 & _selectedVelocity <= 127 & pitch != -1)
                        {
                            LED_ON(-1, pitch, _selectedVelocity);
                            lededit_ctrl["lededit_mc" + Conversions.ToString(pitch)].BackColor =
                                ColorTranslator.FromHtml("#" + ColorLibrary.Velo2HTML(Conversions.ToString(_selectedVelocity)));
                            lededit_ctrl["lededit_mc" + Conversions.ToString(pitch)].Tag = "v;" + Conversions.ToString(_selectedVelocity);
                        }
                    }
                }
            }

            public void LED_ON(int x, int y, int velocity)
            {
                // x > 0 addresses a pad and x = -1 a side button numbered by y; x = 0 or below -1
                // sends nothing.
                if (x > 0)
                    keyLEDAssist_LEDConverter.LED_ON(new Point(x, y), velocity, ref _outputDevice, Launchpad, IsCustomMode);
                else if (x == -1)
                    keyLEDAssist_LEDConverter.LEDON_MC(y, velocity, ref _outputDevice, Launchpad, IsCustomMode);
            }

            /// <summary>
            /// Sends velocity 0 to all 64 pads, then to side buttons 1 to 32 whatever the model's
            /// count.
            /// </summary>
            public void LED_Flush()
            {
                int x = 1;
                do
                {
                    int y = 1;
                    do
                    {
                        keyLEDAssist_LEDConverter.LED_ON(new Point(x, y), 0, ref _outputDevice, Launchpad, IsCustomMode);
                        y = checked(y + 1);
                    }
                    while (y <= 8);
                    x = checked(x + 1);
                }
                while (x <= 8);

                {
                    int pitch = 1;
                    do
                    {
                        keyLEDAssist_LEDConverter.LEDON_MC(pitch, 0, ref _outputDevice, Launchpad, IsCustomMode);
                        pitch = checked(pitch + 1);
                    }
                    while (pitch <= 32);
                }
            }

            /// <summary>
            /// Tells the converters which message produced a number, since some models map control
            /// change and note-on differently, as in LPS_MC_GetKey.
            /// </summary>
            public enum CommandCode
            {
                NoteOn,
                ControlChange,
            }
        }
    }

}
