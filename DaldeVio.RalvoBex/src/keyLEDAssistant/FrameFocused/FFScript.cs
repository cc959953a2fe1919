/*
 * Loads a frame-based LED script from an XML "ffscript" document, keeps its frames and timing in
 * memory, writes it back to XML and renders it as keyLED text. The constructor picks one of two
 * shapes by the script name: "FeedBack" fills three dictionaries keyed by chain number, while any
 * other name fills a single frame list with one delay, loop count and button flag. Convert2Frames
 * builds the frame lists for both shapes. Save2Xml writes the same element layout back. The two
 * Convert2keyLED overloads pass one frame list and its delay to GetrawkeyLED, so callers must pick
 * the overload that matches isFeedBack.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Linq;
using DaldeVio.RalvoBex.keyLEDAssistant.FrameFocused.Elements;
using DaldeVio.RalvoBex.keyLEDAssistant.My;

namespace DaldeVio.RalvoBex.keyLEDAssistant.FrameFocused
{
    public class FFScript
    {
        public Version keyLEDAssistantLibVersion;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _isFeedBack;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _scriptName;
        /// <summary>
        /// Selects which members the constructor fills. When false, isMCBtn, scriptDelay,
        /// scriptLoopNum and ScriptFrames are set and the Feedback dictionaries stay null. When
        /// true, only the three dictionaries are set and ScriptFrames stays null.
        /// </summary>
        public bool isFeedBack
        {
            get
            {
                return _isFeedBack;
            }
            set
            {
                _isFeedBack = value;
            }
        }
        public string scriptName
        {
            get
            {
                return _scriptName;
            }
            set
            {
                _scriptName = value;
            }
        }
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _isMCBtn;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int _scriptDelay;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int _scriptLoopNum;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private List<FFScriptFrame> _ScriptFrames;
        /// <summary>
        /// True when the clickedbutton element's x attribute is exactly "mc"; Save2Xml turns this
        /// back into "mc" or "0".
        /// </summary>
        public bool isMCBtn
        {
            get
            {
                return _isMCBtn;
            }
            set
            {
                _isMCBtn = value;
            }
        }
        public int scriptDelay
        {
            get
            {
                return _scriptDelay;
            }
            set
            {
                _scriptDelay = value;
            }
        }
        public int scriptLoopNum
        {
            get
            {
                return _scriptLoopNum;
            }
            set
            {
                _scriptLoopNum = value;
            }
        }

        /// <summary>
        /// The three Feedback dictionaries share chain numbers as keys, taken from each "scripts"
        /// element's chain attribute. Save2Xml and Convert2keyLED(int) look up the delay and loop
        /// count using keys from FeedbackScripts.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Dictionary<int, List<FFScriptFrame>> _FeedbackScripts;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Dictionary<int, int> _FeedbackDelays;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Dictionary<int, int> _FeedbackLoopNums;
        public List<FFScriptFrame> ScriptFrames
        {
            get
            {
                return _ScriptFrames;
            }
            set
            {
                _ScriptFrames = value;
            }
        }

        public Dictionary<int, List<FFScriptFrame>> FeedbackScripts
        {
            get
            {
                return _FeedbackScripts;
            }
            set
            {
                _FeedbackScripts = value;
            }
        }

        public Dictionary<int, int> FeedbackDelays
        {
            get
            {
                return _FeedbackDelays;
            }
            set
            {
                _FeedbackDelays = value;
            }
        }

        public Dictionary<int, int> FeedbackLoopNums
        {
            get
            {
                return _FeedbackLoopNums;
            }
            set
            {
                _FeedbackLoopNums = value;
            }
        }

        /// <summary>
        /// Loads the whole file with XDocument.Load before it reads any field. If the
        /// assistantlibversion or scriptname element is missing, a NullReferenceException is thrown
        /// before either try block is reached.
        /// </summary>
        public FFScript(string Path)
        {
            var scriptFfscript = XDocument.Load(Path).Element("ffscript");
            var versionStr = scriptFfscript.Element("assistantlibversion").Value;
            if (Version.TryParse(versionStr, out Version parsedVersion) == false)
            {
                keyLEDAssistantLibVersion = new Version("0.0.0.0");
            }
            else
            {
                keyLEDAssistantLibVersion = parsedVersion;
            }
            // The comparison is ordinal and case-sensitive, so a script named "feedback" is loaded
            // as a normal script.
            if (scriptFfscript.Element("scriptname").Value != "FeedBack")
            {
                isFeedBack = false;
            }
            else
            {
                isFeedBack = true;
            }
            scriptName = scriptFfscript.Element("scriptname").Value;
            if (!isFeedBack)
            {
                try
                {
                    var clickedbutton = scriptFfscript.Element("clickedbutton");
                    // If the x attribute is missing, a NullReferenceException is thrown here; the
                    // general catch below rewraps it together with the path.
                    isMCBtn = clickedbutton.Attribute("x").Value == "mc";
                    // Only the loaded XML tree is changed and the file on disk is not touched; the
                    // "mc" information lives on in isMCBtn.
                    if (isMCBtn)
                        clickedbutton.Attribute("x").Value = "0";
                    // Conversions.ToInteger throws InvalidCastException on non-numeric text, which
                    // the first catch turns into a message naming the file.
                    scriptDelay = Conversions.ToInteger(scriptFfscript.Element("scriptblock").Element("scripts").Attribute("delay").Value);
                    scriptLoopNum = Conversions.ToInteger(scriptFfscript.Element("scriptblock").Element("scripts").Attribute("loopnumber").Value);
                    ScriptFrames = Convert2Frames(scriptFfscript.Element("scriptblock").Element("scripts").Elements("frame"));
                }
                catch (InvalidCastException)
                {
                    throw new InvalidCastException(string.Format("An error occured while setting variable from script data in {0}. (Casting process failed)", Path));
                }
                catch (Exception ex)
                {
                    throw new Exception(string.Format("An error occured while reading a script in {0}. Error information: {1}", Path, ex.Message));
                }
            }
            else
            {
                FeedbackDelays = new Dictionary<int, int>();
                FeedbackScripts = new Dictionary<int, List<FFScriptFrame>>();
                FeedbackLoopNums = new Dictionary<int, int>();
                // Each "scripts" element is one chain with its own frames, delay and loop count.
                var scripts = scriptFfscript.Element("scriptblock").Elements("scripts");
                foreach (var script in scripts)
                {
                    try
                    {
                        var chain = Conversions.ToInteger(script.Attribute("chain").Value);
                        // Frames are converted before any dictionary is written, so a malformed
                        // frame aborts the load before this chain gets an entry.
                        var blocks = Convert2Frames(script.Elements("frame"));
                        // Dictionary.Add throws ArgumentException when two scripts share a chain
                        // number; the general catch rethrows it as an Exception that names the
                        // file.
                        FeedbackLoopNums.Add(chain, Conversions.ToInteger(script.Attribute("loopnumber").Value));
                        FeedbackDelays.Add(chain, Conversions.ToInteger(script.Attribute("delay").Value));
                        FeedbackScripts.Add(chain, blocks);
                    }
                    catch (InvalidCastException)
                    {
                        throw new InvalidCastException(string.Format("An error occured while setting variable from script data in {0}. (Casting process failed)", Path));
                    }
                    catch (Exception ex)
                    {
                        throw new Exception(string.Format("An error occured while reading a script in {0}. Error information: {1}", Path, ex.Message));
                    }
                }

                // When chain 0 exists, FeedbackScripts and FeedbackDelays are cut down to chain 0
                // only, but FeedbackLoopNums keeps every chain that was read. Example: chains 0, 1
                // and 2 leave {0} in the first two dictionaries and {0, 1, 2} in FeedbackLoopNums.
                // Without a chain 0, all chains stay.
                if (FeedbackScripts.ContainsKey(0))
                {
                    var backupscripts = FeedbackScripts[0];
                    var backupdelay = FeedbackDelays[0];
                    FeedbackScripts.Clear();
                    FeedbackDelays.Clear();
                    FeedbackScripts.Add(0, backupscripts);
                    FeedbackDelays.Add(0, backupdelay);
                }
            }
        }

        /// <summary>
        /// Renders the single-script form. On a feedback script ScriptFrames is null, so the
        /// foreach in GetrawkeyLED throws.
        /// </summary>
        public string Convert2keyLED()
        {
            return GetrawkeyLED(ScriptFrames, scriptDelay);
        }

        /// <summary>
        /// Throws KeyNotFoundException for a chain that was not loaded, or that was dropped because
        /// chain 0 exists.
        /// </summary>
        public string Convert2keyLED(int chain)
        {
            return GetrawkeyLED(FeedbackScripts[chain], FeedbackDelays[chain]);
        }

        /// <summary>
        /// Turns each "frame" element into an FFScriptFrame that holds its 8x8 pad LEDs and its MC
        /// pad LEDs, in document order. An empty sequence sets loopTo to -1, skips the loop and
        /// returns an empty list. Every frame needs both a pad88 and a padmc32 child; a missing
        /// child makes the Elements call fail on null.
        /// </summary>
        private List<FFScriptFrame> Convert2Frames(IEnumerable<XElement> Scriptframes)
        {
            var result = new List<FFScriptFrame>();
            int loopTo = checked(Scriptframes.Count() - 1);
            for (int i = 0; i <= loopTo; i = checked(i + 1))
            {
                var frame = Scriptframes.ElementAtOrDefault(i);
                var pad88 = new List<FFScriptLED>();
                // The enumerator is disposed by hand in finally, which matches what a foreach loop
                // does.
                var pad88Enumerator = default(IEnumerator<XElement>);
                try
                {
                    pad88Enumerator = frame.Element("pad88").Elements("led").GetEnumerator();
                    while (pad88Enumerator.MoveNext())
                    {
                        var led = pad88Enumerator.Current;
                        // Pulse is true only when the attribute text is exactly "true", so "True"
                        // reads as false. Save2Xml writes the text in lower case, which keeps a
                        // round trip stable. A missing x, y, velocity or pulse attribute throws.
                        pad88.Add(new FFScriptLED(Conversions.ToInteger(led.Attribute("x").Value), Conversions.ToInteger(led.Attribute("y").Value), Conversions.ToInteger(led.Attribute("velocity").Value), Equals(led.Attribute("pulse").Value, "true")));
                    }
                }
                finally
                {
                    if (pad88Enumerator != null) pad88Enumerator.Dispose();
                }

                var padmc = new List<FFScriptLED>();
                var padmcEnumerator = default(IEnumerator<XElement>);
                try
                {
                    padmcEnumerator = frame.Element("padmc32").Elements("led").GetEnumerator();
                    while (padmcEnumerator.MoveNext())
                    {
                        var led = padmcEnumerator.Current;
                        // MC pad LEDs are read from y and velocity only; an x attribute, if
                        // present, is ignored.
                        padmc.Add(new FFScriptLED(Conversions.ToInteger(led.Attribute("y").Value), Conversions.ToInteger(led.Attribute("velocity").Value)));
                    }
                }
                finally
                {
                    if (padmcEnumerator != null) padmcEnumerator.Dispose();
                }

                result.Add(new FFScriptFrame(pad88, padmc));
            }

            return result;
        }

        /// <summary>
        /// Writes the in-memory script in the layout the constructor reads. XmlWriter.Create
        /// replaces any existing file at the path. Indentation is turned on.
        /// </summary>
        public void Save2Xml(string path)
        {
            var xmlSettings = new XmlWriterSettings();
            xmlSettings.Indent = true;
            var xmlWriter = XmlWriter.Create(path, xmlSettings);
            xmlWriter.WriteStartDocument();
            xmlWriter.WriteStartElement("ffscript");
            // Stamps the running application's version rather than keyLEDAssistantLibVersion.
            xmlWriter.WriteElementString("assistantlibversion", MyProject.Application.Info.Version.ToString());
            xmlWriter.WriteElementString("scriptname", scriptName);
            if (!isFeedBack)
            {
                xmlWriter.WriteStartElement("clickedbutton");
                // Any x value other than "mc" that was in the loaded file is written back as "0".
                xmlWriter.WriteAttributeString("x", isMCBtn ? "mc" : "0");
                xmlWriter.WriteEndElement();
            }

            xmlWriter.WriteStartElement("scriptblock");
            if (!isFeedBack)
            {
                xmlWriter.WriteStartElement("scripts");
                xmlWriter.WriteAttributeString("delay", Conversions.ToString(scriptDelay));
                xmlWriter.WriteAttributeString("loopnumber", Conversions.ToString(scriptLoopNum));
                foreach (var frame in ScriptFrames)
                {
                    xmlWriter.WriteStartElement("frame");
                    xmlWriter.WriteStartElement("pad88");
                    foreach (var led in frame.LED88Pad)
                    {
                        xmlWriter.WriteStartElement("led");
                        xmlWriter.WriteAttributeString("x", Conversions.ToString(led.x));
                        xmlWriter.WriteAttributeString("y", Conversions.ToString(led.y));
                        xmlWriter.WriteAttributeString("velocity", Conversions.ToString(led.velocity));
                        // bool.ToString yields "True" or "False"; lowering it gives the exact
                        // "true" that Convert2Frames checks for.
                        xmlWriter.WriteAttributeString("pulse", led.pulse.ToString().ToLower());
                        xmlWriter.WriteEndElement();
                    }

                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteStartElement("padmc32");
                    foreach (var led in frame.LEDMCPad)
                    {
                        xmlWriter.WriteStartElement("led");
                        xmlWriter.WriteAttributeString("y", Conversions.ToString(led.y));
                        xmlWriter.WriteAttributeString("velocity", Conversions.ToString(led.velocity));
                        xmlWriter.WriteEndElement();
                    }

                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteEndElement();
                }

                xmlWriter.WriteEndElement();
            }
            else
            {
                // Chains are written in the dictionary's enumeration order. Each chain's delay and
                // loop count are looked up by the same key, so a chain missing from either
                // dictionary throws KeyNotFoundException.
                foreach (var feedback in FeedbackScripts)
                {
                    xmlWriter.WriteStartElement("scripts");
                    xmlWriter.WriteAttributeString("chain", Conversions.ToString(feedback.Key));
                    xmlWriter.WriteAttributeString("delay", Conversions.ToString(FeedbackDelays[feedback.Key]));
                    xmlWriter.WriteAttributeString("loopnumber", Conversions.ToString(FeedbackLoopNums[feedback.Key]));
                    foreach (var frame in feedback.Value)
                    {
                        xmlWriter.WriteStartElement("frame");
                        xmlWriter.WriteStartElement("pad88");
                        foreach (var led in frame.LED88Pad)
                        {
                            xmlWriter.WriteStartElement("led");
                            xmlWriter.WriteAttributeString("x", Conversions.ToString(led.x));
                            xmlWriter.WriteAttributeString("y", Conversions.ToString(led.y));
                            xmlWriter.WriteAttributeString("velocity", Conversions.ToString(led.velocity));
                            xmlWriter.WriteAttributeString("pulse", led.pulse.ToString().ToLower());
                            xmlWriter.WriteEndElement();
                        }

                        xmlWriter.WriteEndElement();
                        xmlWriter.WriteStartElement("padmc32");
                        foreach (var led in frame.LEDMCPad)
                        {
                            xmlWriter.WriteStartElement("led");
                            xmlWriter.WriteAttributeString("y", Conversions.ToString(led.y));
                            xmlWriter.WriteAttributeString("velocity", Conversions.ToString(led.velocity));
                            xmlWriter.WriteEndElement();
                        }

                        xmlWriter.WriteEndElement();
                        xmlWriter.WriteEndElement();
                    }

                    xmlWriter.WriteEndElement();
                }
            }

            // Closes scriptblock; the next line closes the ffscript root. Both are needed on both
            // branches.
            xmlWriter.WriteEndElement();
            xmlWriter.WriteEndElement();
            xmlWriter.WriteEndDocument();
            xmlWriter.Close();
        }

        /// <summary>
        /// Emits, for each frame, one "on" line per 8x8 LED, then one "on mc" line per MC LED, then
        /// a "d" line with the shared delay, each ending in CRLF. Example: one frame with 8x8 LED
        /// x=1 y=2 velocity=5 and no pulse, MC LED y=3 velocity=7, delay 100 gives "on 1 2 a 5",
        /// "on mc 3 a 7", "d 100". The loop count is not written. An empty list gives an empty
        /// string.
        /// </summary>
        private string GetrawkeyLED(List<FFScriptFrame> scripts, int delay)
        {
            var sb = new StringBuilder();
            foreach (var block in scripts)
            {
                foreach (var led in block.LED88Pad)
                {
                    if (led.pulse == false)
                    { 
                        sb.Append(string.Format("on {0} {1} a {2}", led.x, led.y, led.velocity) + "\r\n");
                    }
                    else
                    {
                        // Pulsed LEDs get a trailing " p" on the same line.
                        sb.Append(string.Format("on {0} {1} a {2} p", led.x, led.y, led.velocity) + "\r\n");
                    }
                }

                foreach (var led in block.LEDMCPad)
                    sb.Append(string.Format("on mc {0} a {1}", led.y, led.velocity) + "\r\n");
                // The delay line is written for every frame, even one with no LEDs, so each frame
                // still takes up one delay step.
                sb.Append(string.Format("d {0}", delay) + "\r\n");
            }

            return sb.ToString();
        }
    }

}
