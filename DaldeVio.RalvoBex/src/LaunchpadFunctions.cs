/*
 * Converts incoming note numbers from several Launchpad models into 1-based pad points or into
 * numbered side buttons (MC 1 to 32). GetKey first decodes a note into (X, Y) with the model's
 * formula, or with the drum-rack layout for MF64 and for Pro and X in custom mode. Any point
 * outside the 8 by 8 grid is then treated as a side button and returned as X = -1 with Y from
 * MC_GetKey. MC_GetKey picks a per-model table that returns the MC number, or -1 when the pitch is
 * not a known side button. The class holds no state.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Drawing;


namespace DaldeVio.RalvoBex
{
    namespace keyLEDAssistant
    {
        public class LaunchpadFunctions
        {
            /// <summary>
            /// S and Mini share value 0 and X and MiniMK3 share 4, so a case on S or X also matches
            /// the alias; NewHandler casts its own LaunchpadType into this enum, so the numeric
            /// order must stay aligned.
            /// </summary>
            public enum Launchpad
            {
                S = 0,
                Mini = 0,
                MK2 = 1,
                Pro = 2,
                MF64 = 3,
                X = 4,
                MiniMK3 = X,
            }

            public static Point GetKey(Launchpad launchpadType, int noteNumber)
            {
                // Same as the three-argument overload with custom mode off.
                return GetKey(launchpadType, noteNumber, false);
            }

            public static Point GetKey(Launchpad launchpadType, int noteNumber, bool isCM)
            {
                int X = 0;
                int Y = 0;
                switch (launchpadType)
                {
                    case Launchpad.S:
                        {
                            // Sixteen notes per row: note 104 gives X = 7, Y = 9, which the check
                            // below turns into MC 15.
                            X = noteNumber / 16 + 1;
                            Y = noteNumber % 16 + 1;
                            break;
                        }
                    case Launchpad.MK2:
                        {
                            // Note 89 gives X = 1, Y = 9, outside the grid, and becomes MC 9
                            // below.
                            X = 9 - noteNumber / 10;
                            Y = noteNumber % 10;
                            break;
                        }
                    case Launchpad.Pro:
                    case Launchpad.X:
                        {
                            // Custom mode switches Pro and X to the same drum-rack numbering as
                            // MF64.
                            if (!isCM)
                            {
                                X = 9 - noteNumber / 10;
                                Y = noteNumber % 10;
                            }
                            else
                            {
                                Point temp = GetKey_DrumRackLayout(noteNumber);
                                X = temp.X;
                                Y = temp.Y;
                            }

                            break;
                        }
                    case Launchpad.MF64:
                        {
                            Point temp = GetKey_DrumRackLayout(noteNumber);
                            X = temp.X;
                            Y = temp.Y;
                            break;
                        }
                }

                // Also catches the (0, 0) left when launchpadType matches no case; MC_GetKey is
                // asked with NoteOn, and a Y of -1 means neither a pad nor a known side button.
                if (IsMCFromPoint(X, Y))
                {
                    X = -1;
                    Y = MC_GetKey(launchpadType, noteNumber, NewHandler.CommandCode.NoteOn, isCM);
                }

                return new Point(X, Y);
            }

            public static bool IsPadFromPoint(int x, int y)
            {
                // Pads are 1 to 8 on both axes; 0, 9 and -1 all fall outside.
                return x >= 1 && x <= 8 && (y >= 1 && y <= 8);
            }

            public static bool IsMCFromPoint(int x, int y)
            {
                return !IsPadFromPoint(x, y);
            }

            /// <summary>
            /// Splits 36 to 99 into two four-column halves counted from the bottom: note 36 gives X
            /// = ceil(32 / 4) = 8, Y = 0 + 1 = 1; note 67 gives X = 1, Y = 4; note 68 gives X = 8,
            /// Y = 5; note 99 gives X = 1, Y = 8.
            /// </summary>
            private static Point GetKey_DrumRackLayout(int noteNumber)
            {
                Point returnres = default;
                if (noteNumber >= 36 && noteNumber <= 67)
                {
                    returnres.X = Convert.ToInt32(Math.Ceiling((68 - noteNumber) / 4d));
                }
                else if (noteNumber >= 68 && noteNumber <= 99)
                {
                    returnres.X = Convert.ToInt32(Math.Ceiling((100 - noteNumber) / 4d));
                }
                else
                {
                    // Out-of-range notes get X = -1 so GetKey treats them as side buttons; the Y
                    // computed below is then replaced.
                    returnres.X = -1;
                }

                int Plus = 0;
                if (noteNumber >= 68 && noteNumber <= 99)
                    Plus = 4;
                returnres.Y = noteNumber % 4 + Plus + 1;
                return returnres;
            }

            /// <summary>
            /// Returns the side-button number or -1; MF64 and any unlisted value reach the final
            /// -1, and commandCode matters only for S and for X in custom mode.
            /// </summary>
            public static int MC_GetKey(Launchpad launchpadType, int noteNumber, NewHandler.CommandCode commandCode, bool isCM)
            {
                switch (launchpadType)
                {
                    case Launchpad.S:
                        {
                            return LPS_MC_GetKey(noteNumber, commandCode);
                        }
                    case Launchpad.MK2:
                        {
                            return LPMK2_MC_GetKey(noteNumber);
                        }
                    case Launchpad.Pro:
                        {
                            if (!isCM)
                            {
                                return LPPro_MC_GetKey(noteNumber);
                            }
                            else
                            {
                                return LPPro_CFW_MC_GetKey(noteNumber);
                            }
                        }
                    case Launchpad.X:
                        {
                            if (!isCM)
                            {
                                return LPX_MC_GetKey(noteNumber);
                            }
                            else
                            {
                                int temp = LPX_Legacy_MC_GetKey(noteNumber);
                                // In custom mode on X, note-on results 1 to 8 (pitches 91 to 98)
                                // become -1, while control change keeps them; 100 to 107 map to 9
                                // to 16 for either command.
                                if (commandCode == NewHandler.CommandCode.NoteOn && temp >= 1 && temp <= 8)
                                {
                                    return -1;
                                }

                                return temp;
                            }
                        }
                }

                return -1;
            }

            private static int LPS_MC_GetKey(int pitch, NewHandler.CommandCode commandCode)
            {
                // Checked before the switch so a control change on 104 to 111 gives MC 1 to 8; a
                // note-on 104 instead reaches the switch and gives 15.
                if (commandCode == NewHandler.CommandCode.ControlChange && pitch >= 104 && pitch <= 111)
                    return pitch - 103;
                switch (pitch)
                {
                    case 8:
                    case 24:
                    case 40:
                    case 56:
                    case 72:
                    case 88:
                    case 104:
                    case 120:
                        {
                            // Right column notes 8, 24, ..., 120: pitch 8 gives 8 + ceil(0.5) = 9,
                            // pitch 120 gives 8 + ceil(7.5) = 16.
                            return 8 + Convert.ToInt32(Math.Ceiling(pitch / 16d));
                        }
                }

                return -1;
            }

            private static int LPMK2_MC_GetKey(int pitch)
            {
                // Top row 104 to 111 gives MC 1 to 8 for either command.
                if (pitch >= 104 && pitch <= 111)
                    return pitch - 103;
                switch (pitch)
                {
                    case 89:
                    case 79:
                    case 69:
                    case 59:
                    case 49:
                    case 39:
                    case 29:
                    case 19:
                        {
                            // Right column from the top: 89 gives 17 - 8 = 9, 19 gives 16.
                            return 17 - pitch / 10;
                        }
                }

                return -1;
            }

            private static int LPPro_MC_GetKey(int pitch)
            {
                if (pitch >= 91 && pitch <= 98) // 91, 92, 93, 94, 95, 96, 97, 98
                    return pitch - 90;
                switch (pitch)
                {
                    case 89:
                    case 79:
                    case 69:
                    case 59:
                    case 49:
                    case 39:
                    case 29:
                    case 19:
                        {
                            return 17 - pitch / 10;
                        }

                    default:
                        {
                            // Bottom row 1 to 8 gives MC 17 to 24.
                            if (pitch >= 1 && pitch <= 8) // 1, 2, 3, 4, 5, 6, 7, 8
                            {
                                return 16 + pitch;
                            }
                            else
                            {
                                switch (pitch) // 10, 20, 30, 40, 50, 60, 70, 80
                                {
                                    case 10:
                                    case 20:
                                    case 30:
                                    case 40:
                                    case 50:
                                    case 60:
                                    case 70:
                                    case 80:
                                        {
                                            // Left column: 10 gives 25, 80 gives 32.
                                            return 24 + pitch / 10;
                                        }
                                }
                            }

                            break;
                        }
                }

                return -1;
            }

            private static int LPPro_CFW_MC_GetKey(int pitch)
            {
                if (pitch >= 28 && pitch <= 35) // 28, 29, 30, 31, 32, 33, 34, 35
                    return pitch - 27; // MC 1-8
                if (pitch >= 100 && pitch <= 107) // 100, 101, 102, 103, 104, 105, 106, 107
                {
                    return pitch - 91; // MC 9-16
                }
                else if (pitch >= 108 && pitch <= 123) // 108, 109, 110, 111, 112, 113, 114, 115
                {                                 // 116, 117, 118, 119, 120, 121, 122, 123
                    // Counts down: 108 gives 32 and 123 gives 17.
                    return 140 - pitch; // MC 17-32
                }

                return -1;
            }

            private static int LPX_MC_GetKey(int pitch)
            {
                // Reuses the Pro table but keeps only MC 1 to 16, dropping the bottom row and left
                // column.
                int temp = LPPro_MC_GetKey(pitch);
                if (temp >= 1 && temp <= 16)
                    return temp;
                return -1;
            }

            private static int LPX_Legacy_MC_GetKey(int pitch)
            {
                if (pitch >= 91 && pitch <= 98) // 91, 92, 93, 94, 95, 96, 97, 98
                {
                    return pitch - 90;
                }
                else if (pitch >= 100 && pitch <= 107) // 100, 101, 102, 103, 104, 105, 106, 107
                {
                    return pitch - 91;
                }

                return -1;
            }
        }
    }

}
