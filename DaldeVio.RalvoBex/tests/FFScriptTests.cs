/*
 * Checks FFScript by writing XML to a temporary file, loading it and comparing the keyLED text
 * that Convert2keyLED produces. It covers a single script and a FeedBack script with numbered
 * chains, saves and reloads both kinds, and loads one script that lacks its loopnumber. xUnit
 * builds a fresh instance for each test, so each test gets its own two temporary files, deleted in
 * Dispose.
 */
using System;
using System.IO;
using DaldeVio.RalvoBex.keyLEDAssistant.FrameFocused;
using Xunit;

namespace DaldeVio.RalvoBex.keyLEDAssistant.Tests
{
    public class FFScriptTests : IDisposable
    {
        /// <summary>
        /// The first frame lights pad (1,2), pad (3,4) with pulse, and MC 7; the second frame
        /// lights nothing, so it yields only a delay line.
        /// </summary>
        private const string Frames =
            "<frame><pad88><led x='1' y='2' velocity='5' pulse='false'/><led x='3' y='4' velocity='9' pulse='true'/></pad88>" +
            "<padmc32><led y='7' velocity='3'/></padmc32></frame><frame><pad88/><padmc32/></frame>";

        private const string Normal =
            "<ffscript><assistantlibversion>2.3.0.0</assistantlibversion><scriptname>intro</scriptname><clickedbutton x='mc' y='3'/>" +
            "<scriptblock><scripts delay='100' loopnumber='2'>" + Frames + "</scripts></scriptblock></ffscript>";

        private const string FeedBack =
            "<ffscript><assistantlibversion>2.3.0.0</assistantlibversion><scriptname>FeedBack</scriptname><scriptblock>" +
            "<scripts chain='1' delay='50' loopnumber='4'><frame><pad88/><padmc32/></frame></scripts>" +
            "<scripts chain='2' delay='80' loopnumber='3'>" + Frames + "</scripts></scriptblock></ffscript>";

        private readonly string path = Path.GetTempFileName();
        private readonly string saved = Path.GetTempFileName();

        public void Dispose()
        {
            File.Delete(path);
            File.Delete(saved);
        }

        private FFScript Load(string xml)
        {
            File.WriteAllText(path, xml);
            return new FFScript(path);
        }

        [Fact]
        public void Convert2keyLED_WritesEachFrameAndItsDelay()
        {
            var script = Load(Normal);
            Assert.True(script.isMCBtn);
            // Each frame gives its on lines, with p for a pulsing LED, then one d line carrying
            // the delay. The text holds each frame once even though loopnumber is 2.
            Assert.Equal("on 1 2 a 5\r\non 3 4 a 9 p\r\non mc 7 a 3\r\nd 100\r\nd 100\r\n", script.Convert2keyLED());
        }

        [Fact]
        public void Convert2keyLED_OfAFeedBackScript_WritesTheChain()
        {
            var script = Load(FeedBack);
            Assert.Equal("d 50\r\n", script.Convert2keyLED(1));
            Assert.Equal("on 1 2 a 5\r\non 3 4 a 9 p\r\non mc 7 a 3\r\nd 80\r\nd 80\r\n", script.Convert2keyLED(2));
        }

        [Fact]
        public void Save2Xml_LoadsAgainAsTheSameScript()
        {
            var script = Load(Normal);
            script.Save2Xml(saved);
            var again = new FFScript(saved);
            Assert.Equal(script.Convert2keyLED(), again.Convert2keyLED());
            Assert.Equal(2, again.scriptLoopNum);
            Assert.True(again.isMCBtn);

            var feedBack = Load(FeedBack);
            feedBack.Save2Xml(saved);
            again = new FFScript(saved);
            Assert.Equal(feedBack.Convert2keyLED(2), again.Convert2keyLED(2));
            Assert.Equal(3, again.FeedbackLoopNums[2]);
        }

        [Fact]
        public void AScriptWithoutItsLoopNumber_NamesTheFile()
        {
            // Assert.Throws requires exactly Exception, not a subclass, and the throw must come
            // from loading the file.
            var error = Assert.Throws<Exception>(() => Load(Normal.Replace(" loopnumber='2'", "")));
            Assert.Contains(path, error.Message);
        }
    }
}
