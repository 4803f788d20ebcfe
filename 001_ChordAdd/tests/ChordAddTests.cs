/*
 * Runs ChordAdd.exe end to end in a pseudo-terminal and checks what it writes to chords.txt and
 * chords.bak. Each test gets its own temporary folder, which Dispose deletes. Run seeds that
 * folder with a two-entry UTF-16 chords.txt unless the test already wrote one, then answers each
 * prompt in the given order. AddChord scripts the confirm, notes and name prompts, and ChordsTxt
 * reads the result back as UTF-16 lines.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using Xunit;

namespace ChordAdd.Tests {
    public class ChordAddTests : IDisposable {
        const string Exit = "Нажмите любую клавишу для выхода...";
        static readonly byte[] OldFile = Encoding.Unicode.GetPreamble().Concat(Encoding.Unicode.GetBytes("2\r\nold1\r\nold2\r\n")).ToArray();

        /// <summary>
        /// xUnit builds a new class instance for each test, so every test works in a fresh folder.
        /// </summary>
        readonly string dir = Directory.CreateTempSubdirectory("chordadd").FullName;

        public void Dispose() => Directory.Delete(dir, true);

        // Runs ChordAdd.exe under Mono in a pseudo-terminal (util-linux script) in the test's folder,
        // whose chords.txt holds two entries unless the test wrote its own, writing each answer once
        // its prompt has shown.
        void Run(params string[] promptsAndAnswers) {
            if (!File.Exists(Path.Combine(dir, "chords.txt"))) File.WriteAllBytes(Path.Combine(dir, "chords.txt"), OldFile);
            var psi = new ProcessStartInfo("script", "-qec \"mono '" + Path.Combine(AppContext.BaseDirectory, "ChordAdd.exe") + "'\" /dev/null") {
                WorkingDirectory = dir, RedirectStandardInput = true, RedirectStandardOutput = true, StandardOutputEncoding = Encoding.UTF8,
            };
            psi.Environment["TERM"] = "xterm";
            psi.Environment["LANG"] = "C.UTF-8";
            var output = new StringBuilder();
            using var p = Process.Start(psi);
            // Drains output continuously so the child never blocks on a full pipe, appending under
            // a lock because the prompt loop reads the same builder.
            new Thread(() => {
                var buf = new char[256];
                int n;
                while ((n = p.StandardOutput.Read(buf, 0, buf.Length)) > 0)
                    lock (output) output.Append(buf, 0, n);
            }).Start();
            int from = 0;
            for (int i = 0; i < promptsAndAnswers.Length; i += 2) {
                var deadline = DateTime.Now.AddSeconds(30);
                int at;
                while (true) {
                    // Searching from the end of the previous match keeps a prompt text that was
                    // printed earlier from matching twice.
                    lock (output) at = output.ToString().IndexOf(promptsAndAnswers[i], from, StringComparison.Ordinal);
                    if (at >= 0) break;
                    Assert.True(DateTime.Now < deadline, "no prompt '" + promptsAndAnswers[i] + "' in: " + output);
                    Thread.Sleep(50);
                }
                from = at + promptsAndAnswers[i].Length;
                // A short pause gives the program time to start reading before the answer arrives.
                Thread.Sleep(200);
                p.StandardInput.Write(promptsAndAnswers[i + 1]);
                p.StandardInput.Flush();
            }
            // Fails the test if the program is still running, for example because it waits on a
            // prompt the script never answered.
            Assert.True(p.WaitForExit(30000), "ChordAdd did not exit: " + output);
        }

        /// <summary>
        /// Answers end in a carriage return, as Enter does in a terminal, and "x" dismisses the
        /// exit prompt.
        /// </summary>
        void AddChord(string notes, string name) =>
            Run("(Y/N)", "y", "F#):", notes + "\r", "m6):", name + "\r", Exit, "x");

        string[] ChordsTxt() => File.ReadAllLines(Path.Combine(dir, "chords.txt"), Encoding.Unicode);

        [Fact]
        public void AddsTheChordInAllTwelveTranspositions() {
            AddChord("C, E, G", "M");
            string[] lines = ChordsTxt();
            // The two old entries plus twelve transpositions give 14, the new header value, and
            // the header line makes 15.
            Assert.Equal(15, lines.Length);
            Assert.Equal(new[] { "14", "old1", "old2" }, lines.Take(3));
            Assert.Equal("145,CnM", lines[3]);
            Assert.Equal("2120,HnM", lines[14]);
            Assert.Equal(OldFile, File.ReadAllBytes(Path.Combine(dir, "chords.bak")));
        }

        [Fact]
        public void AddsTheChordToAFileOf4097Lines() {
            File.WriteAllText(Path.Combine(dir, "chords.txt"), "0\r\n" + string.Concat(Enumerable.Repeat("x\r\n", 4097)), Encoding.Unicode);
            AddChord("C", "M");
            string[] lines = ChordsTxt();
            // Index 4098 is the first line after the header and the 4097 old lines, so the new
            // entries are appended after them.
            Assert.Equal(1 + 4097 + 12, lines.Length);
            Assert.Equal("1,CnM", lines[4098]);
        }

        [Theory]
        [InlineData("До, Ми-бемоль", "9,CnX")]
        [InlineData("Es, B, H", "3080,CnX")]
        [InlineData("Eb, F#", "72,CnX")]
        public void SpellingsOfNotesMapToTheirType(string notes, string firstEntry) {
            AddChord(notes, "X");
            Assert.Equal(firstEntry, ChordsTxt()[3]);
        }

        [Fact]
        public void AnsweringNLeavesChordsTxtUntouched() {
            // After "n", the exit prompt still appears, and no backup is written.
            Run("(Y/N)", "n", Exit, "\r");
            Assert.Equal(OldFile, File.ReadAllBytes(Path.Combine(dir, "chords.txt")));
            Assert.False(File.Exists(Path.Combine(dir, "chords.bak")));
        }
    }
}
