/*
 * Adds one chord shape to the chords.txt table, entered as note names and written out for all
 * twelve roots. Main reads the whole file first: the chord count from line one, then every other
 * line into the `rest` buffer. It turns the user's notes into a 12-bit pitch-class mask and
 * derives the mask for each transposition. It then renames the old file to chords.bak and writes a
 * new chords.txt. The new file holds the count raised by twelve, the old lines unchanged and
 * twelve new "mask,RootName" lines.
 */
using System;
using System.IO;

namespace ChordAdd {
    [Microsoft.VisualBasic.CompilerServices.StandardModule()]
    sealed class Module1 {
        private static int ch_types;
        private static string chstr;
        /// <summary>
        /// This static initializer opens chords.txt as UTF-16 when the class first loads, so a
        /// missing file throws before Main's first statement runs.
        /// </summary>
        private static global::System.IO.StreamReader chordstxt_read = new StreamReader("chords.txt", System.Text.Encoding.Unicode);
        /// <summary>
        /// The buffer holds at most 4097 lines after the count line; one more line makes the loop
        /// below throw IndexOutOfRangeException.
        /// </summary>
        private static string[] rest = new string[4097];
            [global::System.STAThread()]
            public static void Main() {
                // The first line must be an integer chord count; otherwise Conversions.ToInteger
                // throws.
                ch_types = global::Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(chordstxt_read.ReadLine());

                int rest_count = 0;
                while ((!chordstxt_read.EndOfStream)) {
                    rest[rest_count] = chordstxt_read.ReadLine();
                    rest_count = checked(rest_count + 1);
                }
                // The reader must be closed here, because the file is renamed further down.
                chordstxt_read.Close();

                System.Console.Clear();
                System.Console.ForegroundColor = ConsoleColor.White;
            global::System.Console.WriteLine("Добро пожаловать в утилиту ChordAdd!");
            global::System.Console.WriteLine("Она позволяет добавить в файл chords.txt новые аккорды.");
            global::System.Console.Write("Хотите продолжить? (Y/N)");
            Microsoft.VisualBasic.Collection Chord_Notes;
            bool[] Selected;
            string[] Actual_Show;
            int f;
                System.ConsoleKeyInfo answer = System.Console.ReadKey();
                // Only N exits; any other key continues.
                if (answer.Key == ConsoleKey.N) {
                    System.Console.WriteLine();
                    System.Console.WriteLine("Нажмите любую клавишу для выхода...");
                    System.Console.ReadLine();
                    return;
                }
                global::System.Console.WriteLine();
                global::System.Console.WriteLine("Введите ноты, которые входят в Ваш аккорд от ноты До");
                global::System.Console.WriteLine("(можно вводить так: До, Ми-бемоль, Фа-диез");
                global::System.Console.WriteLine("или так: C, Es, Fis");
                global::System.Console.WriteLine("или так: C, Eb, F#):");
                chstr = System.Console.ReadLine();
                // Input such as "C, E, G" splits into "C", " E", " G", and the loop below trims
                // the spaces.
                Actual_Show = chstr.Split(',');

                checked {
                    for (f = 0; f < Actual_Show.Length; f++)
                        Actual_Show[f] = Actual_Show[f].Trim(' ');
                }
                Chord_Notes = new Microsoft.VisualBasic.Collection();

                foreach (string note in Actual_Show) {
                    // Each note is also its own key, and a repeated key throws ArgumentException,
                    // so "C, E, C", or two empty entries from ",,", stops the program.
                    Chord_Notes.Add(note, note, null, null);
                }
                Actual_Show = new string[] { "До", "До-диез/Ре-бемоль", "Ре", "Ре-диез/Ми-бемоль", "Ми", "Фа", "Фа-диез/Соль-бемоль", "Соль", "Соль-диез/Ля-бемоль", "Ля", "Ля-диез/Си-бемоль", "Си" };
                // Only indexes 0 to 11 are used, one per semitone above C.
                Selected = new bool[13];
                Selected[0] = (Chord_Notes.Contains("C") | Chord_Notes.Contains("До"));
                Selected[1] = (Chord_Notes.Contains("Cis") | Chord_Notes.Contains("C#") | Chord_Notes.Contains("До-диез") | Chord_Notes.Contains("Des") | Chord_Notes.Contains("Db") | Chord_Notes.Contains("Ре-бемоль"));
                Selected[2] = (Chord_Notes.Contains("D") | Chord_Notes.Contains("Ре"));
                Selected[3] = (Chord_Notes.Contains("Dis") | Chord_Notes.Contains("D#") | Chord_Notes.Contains("Ре-диез") | Chord_Notes.Contains("Es") | Chord_Notes.Contains("Eb") | Chord_Notes.Contains("Ми-бемоль"));
                Selected[4] = (Chord_Notes.Contains("E") | Chord_Notes.Contains("Ми"));
                Selected[5] = (Chord_Notes.Contains("F") | Chord_Notes.Contains("Фа"));
                Selected[6] = (Chord_Notes.Contains("Fis") | Chord_Notes.Contains("F#") | Chord_Notes.Contains("Фа-диез") | Chord_Notes.Contains("Ges") | Chord_Notes.Contains("Gb") | Chord_Notes.Contains("Соль-бемоль"));
                Selected[7] = (Chord_Notes.Contains("G") | Chord_Notes.Contains("Соль"));
                Selected[8] = (Chord_Notes.Contains("Gis") | Chord_Notes.Contains("G#") | Chord_Notes.Contains("Соль-диез") | Chord_Notes.Contains("As") | Chord_Notes.Contains("Ab") | Chord_Notes.Contains("Ля-бемоль"));
                Selected[9] = (Chord_Notes.Contains("A") | Chord_Notes.Contains("Ля"));
                // In this naming B means B-flat, and the natural note is H on the next line.
                Selected[10] = (Chord_Notes.Contains("Ais") | Chord_Notes.Contains("A#") | Chord_Notes.Contains("Ля-диез") | Chord_Notes.Contains("B") | Chord_Notes.Contains("Си-бемоль"));
                Selected[11] = (Chord_Notes.Contains("H") | Chord_Notes.Contains("Си"));

                global::System.Console.Write("Введенный Вами аккорд содержит ноты:");
                int[] ChordType = new int[13];
                int ch_type;
                checked {
                    ch_type = 0;
                    int a;
                    a = 0;
                    do {
                        if (Selected[a] == true) {
                            global::System.Console.Write("{0} ", Actual_Show[a]);
                            // Each selected semitone a adds 2^a, so C, E, G (0, 4, 7) gives 1 + 16
                            // + 128 = 145.
                            ch_type = (int)Math.Round(ch_type + Math.Pow(2, a));
                        }
                        a++;
                    } while (a <= 11);
                    global::System.Console.WriteLine();
                    global::System.Console.WriteLine("Тип аккорда: {0}", ch_type);
                    ChordType[0] = ch_type;
                    a = 1;
                    // Doubling modulo 4095 rotates the 12-bit mask up one semitone, because 2^12
                    // leaves remainder 1. For example, 2048 (B alone) becomes 4096 % 4095 = 1 (C
                    // alone), and 145 becomes 290 for C-sharp major. A mask of all twelve notes,
                    // 4095, gives 0.
                    do {
                        ChordType[a] = 2 * ChordType[a - 1];
                        ChordType[a] %= 4095;
                        a++;
                    } while (a <= 11);
                    global::System.Console.Write("Введите обозначение для этого аккорда (к примеру, m7b5 или m6):");
                }
                string ch_name = System.Console.ReadLine();
                // The count grows by 12 because twelve lines are appended below.
                ch_types = checked(ch_types + 12);
                // An existing chords.bak is deleted first so that the rename can take its name.
                if (Microsoft.VisualBasic.FileIO.FileSystem.FileExists("chords.bak")) {
                    Microsoft.VisualBasic.FileSystem.Kill("chords.bak");
                }
                Microsoft.VisualBasic.FileSystem.Rename("chords.txt", "chords.bak");
                global::System.IO.StreamWriter ChordsText = new StreamWriter("chords.txt", false, System.Text.Encoding.Unicode);
                ChordsText.AutoFlush = true;
                ChordsText.WriteLine(ch_types);
                int b2;

                checked {
                    for (int j = 0; j < rest_count; j++) {
                        ChordsText.WriteLine(rest[j]);
                    }
                }
                // rest[rest_count] is the slot after the last line that was read, so this writes nothing;
                // after 4097 lines there is no such slot.
                if (rest_count < rest.Length) ChordsText.Write(rest[rest_count]);
                // Index i names the root i semitones above C, matching ChordType[i]; "Bn" is
                // B-flat and "Hn" is B natural.
                string[] OtherLang = new string[] { "Cn", "C#", "Dn", "D#", "En", "Fn", "F#", "Gn", "G#", "An", "Bn", "Hn" };
                checked {
                    b2 = 0;
                    do {
                        // Each line is "mask,root+name"; with the name "maj" and the notes C, E,
                        // G, the first two lines are "145,Cnmaj" and "290,C#maj".
                        ChordsText.WriteLine("{0},{1}{2}", ChordType[b2], OtherLang[b2], ch_name);
                        b2++;
                    } while (b2 <= 11);
                }
                System.Console.WriteLine("Аккорд (от всех 12 нот) успешно добавлен в файл chords.txt");
                System.Console.WriteLine("Старый файл сохранен под именем chords.bak");
                System.Console.WriteLine("Нажмите любую клавишу для выхода...");
                System.Console.ReadKey();
        }
    }
}
