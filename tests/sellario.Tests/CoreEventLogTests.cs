/*
 * Runs CoreEventLog's file and folder helpers against real files in a fresh temporary folder for
 * each test. Each test checks the returned values and the state of the disk after every call.
 * Several tests chain calls on the same files, so each assert depends on what the previous call
 * left behind. err is reused across calls, and after a failure only its prefix is checked.
 */
using System.IO;
using RalsaVia.Utilities.Common;
using Xunit;

namespace sellario.Tests
{
    public class CoreEventLogTests
    {
        /// <summary>
        /// xUnit creates a new class instance for each test, so this instance is not shared between
        /// tests.
        /// </summary>
        private readonly CoreEventLog _utils = new CoreEventLog();

        [Fact]
        public void CoreFileCopy_CopiesAndMakesTheCopyWritable()
        {
            using (var dir = new TestFolders())
            {
                string src = dir.File("a.txt", "abc");
                // The source is read-only, so the last assert shows that the copy made with these
                // trailing flags ends up writable.
                new FileInfo(src).IsReadOnly = true;
                string dest = Path.Combine(dir.Root, "b.txt");
                string err = "";
                bool abort = false;

                Assert.True(_utils.CoreFileCopy(src, dest, ref err, ref abort, false, true));
                Assert.Equal("abc", File.ReadAllText(dest));
                Assert.False(new FileInfo(dest).IsReadOnly);
            }
        }

        [Fact]
        public void CoreFileCopy_RefusesMissingSourceExistingDestinationAndMissingFolder()
        {
            using (var dir = new TestFolders())
            {
                string src = dir.File("a.txt", "new");
                string existing = dir.File("b.txt", "old");
                string err = "";
                bool abort = false;

                // The missing source is reported even though the destination also exists.
                Assert.False(_utils.CoreFileCopy(Path.Combine(dir.Root, "none.txt"), existing, ref err, ref abort));
                Assert.StartsWith("File does not exist", err);
                // Without the overwrite argument, an existing destination is refused and its old
                // content is kept.
                Assert.False(_utils.CoreFileCopy(src, existing, ref err, ref abort));
                Assert.StartsWith("File already exists", err);
                Assert.Equal("old", File.ReadAllText(existing));
                // A destination folder that doesn't exist is not created; the copy fails instead.
                Assert.False(_utils.CoreFileCopy(src, Path.Combine(dir.Root, "no", "b.txt"), ref err, ref abort));
                Assert.StartsWith("Failed to find folder", err);

                // Passing true as the fifth argument allows the same existing file to be replaced.
                Assert.True(_utils.CoreFileCopy(src, existing, ref err, ref abort, true));
                Assert.Equal("new", File.ReadAllText(existing));
            }
        }

        [Fact]
        public void CompareFileBytes_TrueOnlyForEqualContentOfTwoFiles()
        {
            using (var dir = new TestFolders())
            {
                string a = dir.File("a.txt", "same");
                string b = dir.File("b.txt", "same");
                string c = dir.File("c.txt", "sane");
                string d = dir.File("d.txt", "longer");
                bool dup = false;
                string err = "";

                Assert.True(_utils.CompareFileBytes(a, b, ref dup, ref err));
                // dup is set when the contents match and is reset to false on the next mismatch.
                Assert.True(dup);
                Assert.False(_utils.CompareFileBytes(a, c, ref dup, ref err));
                Assert.False(dup);
                // Contents of different length compare as false.
                Assert.False(_utils.CompareFileBytes(a, d, ref dup, ref err));
                // A file compared with itself gives false, so true means two distinct files with
                // equal bytes.
                Assert.False(_utils.CompareFileBytes(a, a, ref dup, ref err));
                // A missing second file gives false instead of an exception.
                Assert.False(_utils.CompareFileBytes(a, Path.Combine(dir.Root, "none"), ref dup, ref err));
                // While b is held open for reading, the comparison still succeeds, so its reads
                // don't need exclusive access.
                using (new FileStream(b, FileMode.Open, FileAccess.Read))
                {
                    Assert.True(_utils.CompareFileBytes(a, b, ref dup, ref err));
                }
            }
        }

        [Fact]
        public void SetReadOnly_SetsAndClearsTheFlag()
        {
            using (var dir = new TestFolders())
            {
                string file = dir.File("a.txt", "x");

                // A true return is expected both when setting and when clearing the flag.
                Assert.True(_utils.SetReadOnly(file, true));
                Assert.True(new FileInfo(file).IsReadOnly);
                Assert.True(_utils.SetReadOnly(file, false));
                Assert.False(new FileInfo(file).IsReadOnly);
            }
        }

        [Fact]
        public void CoreFileMove_ReturnsItsResultCodes()
        {
            using (var dir = new TestFolders())
            {
                string src = dir.File("a.txt", "moved");
                string dest = dir.File("b.txt", "old");

                // Result codes: 1 for a missing source, 3 for an existing destination when
                // overwriteDest is false, 4 for a missing destination folder, 0 on success, and 6
                // for moving a file onto itself.
                Assert.Equal(1, _utils.CoreFileMove(Path.Combine(dir.Root, "none.txt"), dest));
                Assert.Equal(3, _utils.CoreFileMove(src, dest, overwriteDest: false));
                Assert.Equal(4, _utils.CoreFileMove(src, Path.Combine(dir.Root, "no", "b.txt")));
                // With overwriteDest left at its default, the old b.txt is replaced and a.txt is
                // gone afterwards.
                Assert.Equal(0, _utils.CoreFileMove(src, dest));
                Assert.False(File.Exists(src));
                Assert.Equal("moved", File.ReadAllText(dest));
                // Moving a file onto itself leaves its content as it was.
                Assert.Equal(6, _utils.CoreFileMove(dest, dest));
                Assert.Equal("moved", File.ReadAllText(dest));
            }
        }

        [Fact]
        public void CoreFileDelete_ReportsAMissingFileOnlyWhenAsked()
        {
            using (var dir = new TestFolders())
            {
                string file = dir.File("a.txt", "x");
                string err = "";

                Assert.True(_utils.CoreFileDelete(file, ref err));
                Assert.False(File.Exists(file));
                Assert.False(_utils.CoreFileDelete(file, ref err));
                Assert.StartsWith("File does not exist", err);
                // Passing false as the third argument makes a missing file count as success.
                Assert.True(_utils.CoreFileDelete(file, ref err, false));
            }
        }

        [Fact]
        public void CoreFolderCreateAndDelete_WorkOnNestedFolders()
        {
            using (var dir = new TestFolders())
            {
                string folder = Path.Combine(dir.Root, "a", "b");

                // The intermediate folder a is created together with b.
                Assert.True(_utils.CoreFolderCreate(folder));
                dir.File(Path.Combine("a", "b", "c.txt"), "x");
                // A non-empty tree is deleted recursively.
                Assert.True(_utils.CoreFolderDelete(Path.Combine(dir.Root, "a")));
                Assert.False(Directory.Exists(Path.Combine(dir.Root, "a")));
                // Deleting a folder that is already gone still returns true.
                Assert.True(_utils.CoreFolderDelete(Path.Combine(dir.Root, "a")));
            }
        }

        [Fact]
        public void CoreFolderCopy_CopiesTheTreeAndOverwritesOnlyWhenAsked()
        {
            using (var dir = new TestFolders())
            {
                dir.File(Path.Combine("src", "a.txt"), "a");
                dir.File(Path.Combine("src", "sub", "b.txt"), "b");
                string src = Path.Combine(dir.Root, "src");
                string dest = Path.Combine(dir.Root, "dest");

                Assert.True(_utils.CoreFolderCopy(src, dest));
                Assert.Equal("b", File.ReadAllText(Path.Combine(dest, "sub", "b.txt")));
                File.WriteAllText(Path.Combine(src, "a.txt"), "changed");
                // Without overwrite, any file already present makes the whole copy return false,
                // and the old content stays.
                Assert.False(_utils.CoreFolderCopy(src, dest));
                Assert.Equal("a", File.ReadAllText(Path.Combine(dest, "a.txt")));
                File.Delete(Path.Combine(dest, "a.txt"));
                // This call still fails even with a.txt removed, because sub/b.txt is already at
                // the destination.
                Assert.False(_utils.CoreFolderCopy(src, dest));
                // With overwrite true, the existing files are replaced, so a.txt gets the changed
                // content.
                Assert.True(_utils.CoreFolderCopy(src, dest, true));
                Assert.Equal("changed", File.ReadAllText(Path.Combine(dest, "a.txt")));
                Assert.False(_utils.CoreFolderCopy(Path.Combine(dir.Root, "none"), dest));
            }
        }

        [Fact]
        public void CoreFolderQuickTest_WritesAndCleansUpOrFails()
        {
            using (var dir = new TestFolders())
            {
                string folder = Path.Combine(dir.Root, "new");
                string file = dir.File("file", "x");

                // The missing folder is created and its probe file removed, so the folder is left
                // empty.
                Assert.True(_utils.CoreFolderQuickTest(folder));
                Assert.Empty(Directory.GetFiles(folder));
                // A folder can't be made beneath a regular file, so the test reports failure.
                Assert.False(_utils.CoreFolderQuickTest(Path.Combine(file, "sub")));
            }
        }

        [Fact]
        public void RemoveSpecialCharacters_KeepsSafeCharactersAndDropsOrReplacesTheRest()
        {
            // The input is a, space, b, !, é, ., c, _, -, 9. With false, the space, ! and é are
            // dropped, giving ab.c_-9. With true, each of the three becomes #, giving a#b##.c_-9,
            // so é counts as special.
            Assert.Equal("ab.c_-9", _utils.RemoveSpecialCharacters("a b!\u00e9.c_-9", false, "#"));
            Assert.Equal("a#b##.c_-9", _utils.RemoveSpecialCharacters("a b!\u00e9.c_-9", true, "#"));
        }
    }
}
