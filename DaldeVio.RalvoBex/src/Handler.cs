/*
 * Maps a Launchpad's pads to 1-based (X, Y) points and back, and records colors picked on the
 * device into Windows Forms buttons and a per-pad color grid. DoAssist sends each incoming MIDI
 * event to a handler chosen by NowMode. That handler turns a control-change controller number into
 * a point with RecvMidiSig, paints the matching button from buttonDic with NowColor, and stores a
 * copy of NowColor in NowbuttonColors. AddFrame snapshots that grid into keyLEDFrames, which
 * ReadFrame and RemoveFrame access by index. SendMidiSig goes the other way, encoding a point into
 * a three-byte note-on for outputDevice; its checked casts throw OverflowException when a computed
 * byte leaves 0 to 255.
 */
using Microsoft.VisualBasic.CompilerServices;
using NAudio.Midi;
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Windows.Forms;
namespace DaldeVio.RalvoBex
{
    namespace keyLEDAssistant
    {
        /// <summary>
        /// Every field is public and read directly by each method, so a caller may swap the device,
        /// buttons, colors or layout between events and the next call uses the new value.
        /// </summary>
        [Obsolete("This Class isn't used anymore. Please use 'NewHandler' instead.")]
        public class Handler
        {

            /// <summary>
            /// DoAssist calls FullPad_Assistant for FullPadMode and FunctionButtonMode2_Assistant
            /// for FunctionButtonMode2; FullPadMode is the starting value.
            /// </summary>
            public enum keyLEDAssistantWorkMode
            {
                FullPadMode,
                FunctionButtonMode1,
                FunctionButtonMode2
            }

            /// <summary>
            /// Picks the note-number layout used by SendMidiSig and RecvMidiSig; LaunchpadMK2 and
            /// LaunchpadPro share one formula, so they encode and decode identically.
            /// </summary>
            public enum LaunchpadType
            {
                LaunchpadS,
                LaunchpadMK2,
                LaunchpadPro,
                MidiFighter,
            }

            /// <summary>
            /// One pad's color entry; the assist handlers store a new instance per pad, so grid
            /// cells never share an object with NowColor.
            /// </summary>
            public class AssistantButtonValue
            {
                public bool isVelocity;
                public Color rgbColor;
                public int Velocity;

                public AssistantButtonValue(bool isVelocity, Color rgbColor, int Velocity)
                {
                    this.isVelocity = isVelocity;
                    this.rgbColor = rgbColor;
                    this.Velocity = Velocity;
                }
            }


            /// <summary>
            /// 登録するボタン要素（Dictionaryで登録）
            /// </summary>
            [SuppressMessage("ReadOnly", "Microsoft.Security:CA2104:DoNotDeclareReadOnlyMutableReferenceTypes")]
            public Dictionary<string, Button> buttonDic;

            /// <summary>
            /// MIDIを送信するデバイス<br/>
            /// 事前に代入が必要です。
            /// </summary>
            public MidiOut outputDevice;

            /// <summary>
            /// ボタンの色のフレームデータ<br/>
            /// フレームは先頭から。
            /// </summary>
            public List<AssistantButtonValue[,]> keyLEDFrames = new List<AssistantButtonValue[,]>();

            /// <summary>
            /// FPMモードで書いているボタンの色リスト<br/>
            /// </summary>
            public AssistantButtonValue[,] NowbuttonColors = new AssistantButtonValue[0, 0];

            /// <summary>
            /// FPMモードで入力を受けた場合に入力する色
            /// </summary>
            public AssistantButtonValue NowColor;

            /// <summary>
            /// AFWが書かれているLaunchpadのタイプ<br/>
            /// 代入が必要です。
            /// </summary>
            public LaunchpadType Launchpad;

            /// <summary>
            /// keyLEDアシスタントの動作モード
            /// </summary>
            public keyLEDAssistantWorkMode NowMode = keyLEDAssistantWorkMode.FullPadMode;

            /// <summary>
            /// keyLEDアシスタントのインスタンスを宣言する<br/>
            /// このコンストラクタは非推奨です。現在は[NewHandler]を使用しています。
            /// </summary>
            /// <param name="_buttonDic">登録するボタン要素（Dictionaryで登録）</param>
            /// <param name="_outputDevice">MIDIを送信するデバイス。代入必須。</param>
            [SuppressMessage("ReadOnly", "Microsoft.Security:CA2104:DoNotDeclareReadOnlyMutableReferenceTypes")]
            public Handler(ref Dictionary<string, Button> _buttonDic, ref MidiOut _outputDevice, LaunchpadType _launchpad)
            {
                // The ref parameters only let the constructor read the caller's variables; the
                // fields keep the objects held at this moment, so reassigning the caller's
                // variable later does not reach this handler.
                buttonDic = _buttonDic;
                outputDevice = _outputDevice;
                Launchpad = _launchpad;
            }

            /// <summary>
            /// keyLEDアシスタントを作動させるメソッド
            /// </summary>
            /// <param name="midiSig">送られてきたMIDIシグナル</param>
            /// <param name="midiCmd">MIDIシグナルのコマンド</param>
            public void DoAssist(MidiEvent midiSig, MidiCommandCode midiCmd)
            {
                // keyLEDアシスタントを実行
                if (NowMode == keyLEDAssistantWorkMode.FullPadMode)
                {
                    // FPMの時
                    FullPad_Assistant(midiSig, midiCmd);
                }
                else if (NowMode == keyLEDAssistantWorkMode.FunctionButtonMode1)
                {
                }
                else if (NowMode == keyLEDAssistantWorkMode.FunctionButtonMode2)
                    FunctionButtonMode2_Assistant(midiSig, midiCmd);
            }

            /// <summary>
            /// Launchpadにボタン状態を要求するMIDIメッセージを送信する<br/>
            /// これはMidi Commandのノートオンです。
            /// </summary>
            /// <param name="x">送るボタンのX座標</param>
            /// <param name="y">送るボタンのY座標</param>
            /// <param name="velo">MIDIメッセージに乗せるベロシティ</param>
            public void SendMidiSig(int x, int y, int velo)
            {
                // Midi Launchpadに送信
                if (Launchpad == LaunchpadType.LaunchpadS)
                    outputDevice.SendBuffer(new byte[] { 144, checked((byte)(((x - 1) * 16) + (y - 1))), checked((byte)velo) });
                else if (Launchpad == LaunchpadType.LaunchpadMK2)
                    outputDevice.SendBuffer(new byte[] { 144, checked((byte)(10 * (9 - x) + y)), checked((byte)velo) });
                else if (Launchpad == LaunchpadType.LaunchpadPro)
                    outputDevice.SendBuffer(new byte[] { 144, checked((byte)(10 * (9 - x) + y)), checked((byte)velo) });
                else if (Launchpad == LaunchpadType.MidiFighter)
                    if (1 <= y & y <= 4)
                        outputDevice.SendBuffer(checked(new byte[] { 144, (byte)(-4 * x + y + 67), (byte)velo }));
                    else if (5 <= y & y <= 8)
                        outputDevice.SendBuffer(checked(new byte[] { 144, (byte)(-4 * x + y + 95), (byte)velo }));
            }

            /// <summary>
            /// ボタンのX, Y座標を得る
            /// </summary>
            /// <param name="pitch">変換するピッチ</param>
            /// <returns>int X(これはボタンのX座標)、int Y(これはボタンのY座標)</returns>
            public Point RecvMidiSig(int pitch)
            {
                // Both stay 0 when no branch matches, so a MidiFighter pitch below 36 or above 99
                // yields (0, 0).
                int resultX = default;
                int resultY = default;
                if (Launchpad == LaunchpadType.LaunchpadS)
                {
                    // Sixteen note numbers per row: pitch 17 gives X = 17 / 16 + 1 = 2, Y = 17 %
                    // 16 + 1 = 2, and SendMidiSig(2, 2) rebuilds (2 - 1) * 16 + (2 - 1) = 17.
                    resultX = pitch / 16 + 1;
                    resultY = pitch % 16 + 1;
                }
                else if (Launchpad == LaunchpadType.LaunchpadMK2)
                {
                    // Rows count down from 9 in tens: pitch 81 gives X = 9 - 8 = 1, Y = 1,
                    // matching SendMidiSig's 10 * (9 - 1) + 1 = 81; pitch 89 gives Y = 9, outside
                    // the eight columns.
                    resultX = 9 - pitch / 10;
                    resultY = pitch % 10;
                }
                else if (Launchpad == LaunchpadType.LaunchpadPro)
                {
                    // Same formula as the LaunchpadMK2 branch.
                    resultX = 9 - pitch / 10;
                    resultY = pitch % 10;
                }
                else if (Launchpad == LaunchpadType.MidiFighter)
                    if (pitch >= 36 & pitch <= 67)
                    {
                        // Left half, counted down from 67 in groups of four: pitch 64 gives X = 3
                        // / 4 + 1 = 1, Y = 4 - 3 = 1, and SendMidiSig(1, 1) yields -4 + 1 + 67 =
                        // 64.
                        resultX = (67 - pitch) / 4 + 1;
                        resultY = 4 - ((67 - pitch) % 4);
                    }
                    else if (pitch >= 68 & pitch <= 99)
                    {
                        // Right half, columns 5 to 8 from pitch 99 down: pitch 99 gives X = 1, Y =
                        // 8, and SendMidiSig(1, 8) yields -4 + 8 + 95 = 99.
                        resultX = (99 - pitch) / 4 + 1;
                        resultY = 8 - ((99 - pitch) % 4);
                    }

                return new Point(resultX, resultY);
            }

            /// <summary>
            /// フレームデータを読み込みます。
            /// </summary>
            /// <param name="frameNum">読み込むフレーム</param>
            /// <returns>
            ///     [<see cref="int"/> x, <see cref="int"/> y]
            /// </returns>
            public AssistantButtonValue[,] ReadFrame(int frameNum)
            {
                // Returns the stored array itself, so edits to it change the frame; an index
                // outside the list makes the List indexer throw ArgumentOutOfRangeException.
                return keyLEDFrames[frameNum];
            }

            /// <summary>
            /// 現在のボタン色のリストを新しいフレームに書き込む（末尾に追加）
            /// </summary>
            /// <seealso cref="RemoveFrame(int)">RemoveFrame(frameNum)</seealso>
            /// <seealso cref="AddFrame(AssistantButtonValue[,])">AddFrame(PadData)</seealso>
            public void AddFrame()
            {
                // Array.Clone is shallow: the frame gets its own array but shares the
                // AssistantButtonValue objects, which stays sound because the handlers replace
                // cells with new instances rather than changing them.
                keyLEDFrames.Add((AssistantButtonValue[,])NowbuttonColors.Clone());
            }

            /// <summary>
            /// 指定したボタン色のリストのフレームデータを新しく書き込む（末尾に追加）
            /// </summary>
            /// <param name="PadData">書き込みたいデータ</param>
            /// <seealso cref="RemoveFrame(int)">RemoveFrame(frameNum)</seealso>
            public void AddFrame(AssistantButtonValue[,] PadData)
            {
                // Stores the caller's array by reference, so later writes to PadData show up in
                // this frame.
                keyLEDFrames.Add(PadData);
            }

            /// <summary>
            /// フレームデータを削除します
            /// </summary>
            /// <param name="frameNum">削除するフレーム</param>
            /// <seealso cref="AddFrame()">AddFrame()</seealso>
            public void RemoveFrame(int frameNum)
            {
                // Frames after frameNum shift down one index.
                keyLEDFrames.RemoveAt(frameNum);
            }

            /// <summary>
            /// 88 Pad Modeで押したshowボタンの色を表示する
            /// </summary>
            public void FullPad_Assistant(MidiEvent midiSig, MidiCommandCode midiCmd)
            {
                // Only control-change events are handled; note-on and other messages are ignored.
                if (midiCmd == MidiCommandCode.ControlChange)
                {
                    ControlChangeEvent controlChange = (ControlChangeEvent)midiSig;
                    // The controller number is decoded as if it were a note pitch in the current
                    // Launchpad layout.
                    Point button = RecvMidiSig((int)controlChange.Controller);
                    // A value of 0 (release) is ignored, so only presses paint a button.
                    if (controlChange.ControllerValue > 0)
                    {
                        // The key is X then Y as digits, e.g. "23" for X = 2, Y = 3; a missing key
                        // makes the Dictionary indexer throw KeyNotFoundException.
                        buttonDic[Conversions.ToString(button.X) + Conversions.ToString(button.Y)].BackColor = NowColor.rgbColor;
                        // The 1-based coordinates index the grid directly, so NowbuttonColors must
                        // be larger than any X and Y received; the initial 0 by 0 array throws
                        // IndexOutOfRangeException. A copy is stored so later changes to NowColor
                        // leave this cell alone.
                        NowbuttonColors[button.X, button.Y] = new AssistantButtonValue(NowColor.isVelocity, NowColor.rgbColor, NowColor.Velocity);
                    }
                }
            }

            /// <summary>
            /// 函数ボタンで押したshowボタンの色を表示する（FWモード2.0）
            /// </summary>
            public void FunctionButtonMode2_Assistant(MidiEvent midiSig, MidiCommandCode midiCmd)
            {
                // Same steps as FullPad_Assistant: a pressed control change paints the decoded
                // button with NowColor and records a copy in NowbuttonColors.
                if (midiCmd == MidiCommandCode.ControlChange)
                {
                    ControlChangeEvent controlChange = (ControlChangeEvent)midiSig;
                    Point button = RecvMidiSig((int)controlChange.Controller);
                    if (controlChange.ControllerValue > 0)
                    {
                        buttonDic[Conversions.ToString(button.X) + Conversions.ToString(button.Y)].BackColor = NowColor.rgbColor;
                        NowbuttonColors[button.X, button.Y] = new AssistantButtonValue(NowColor.isVelocity, NowColor.rgbColor, NowColor.Velocity);
                    }
                }
            }
        }
    }

}
