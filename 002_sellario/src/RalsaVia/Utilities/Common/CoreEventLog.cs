/*
 * Wraps file and folder operations in checks and short retry loops, and reports failure through
 * return values or an error string instead of throwing. CoreFolderCopy walks a tree depth-first,
 * creating each target folder and copying files through CoreFileCopy. CoreFileCopy can
 * byte-compare the result with CompareFileBytes and clear the read-only flag with SetReadOnly.
 * CoreFileMove parks an existing destination under a unique name, retries by calling itself, waits
 * for the result to appear, and removes the parked copy with CoreFileDelete. CompareFileBytes
 * keeps its two streams in instance fields and closes them in a finally block.
 */
using System;
using System.IO;
using System.Threading;
using System.Text;

namespace RalsaVia.Utilities.Common
{
    public class CoreEventLog
    {

        public void TempError()
        {
        }

        public enum eCOL_TYP
        {
            eSIZE = 0,
            eUNUSED = 1,
            eDATE = 2,
            WeekYear = 3,
            eASDE = 4,
            eNUMB = 5,
            eNUMBER = 6
        }

        private string _strInProcName = "";
        private string _lastLoggedUIEvent = "";

        /// <summary>
        /// Keeps only ASCII letters, digits, '.', '_' and '-'. Every other character, accented
        /// letters included, becomes the whole replacement string when changeCharacter is set and
        /// is dropped otherwise. For example, "a b!.txt" with "_" gives "a_b_.txt", and without
        /// replacement gives "ab.txt". A null str throws at the loop.
        /// </summary>
        public string RemoveSpecialCharacters(string str, bool changeCharacter, string replacement)
        {
            StringBuilder sb = new StringBuilder();
            foreach (char c in str)
            {
                if ((c >= '0' && c <= '9') || (c >= 'A' && c <= 'Z') ||
                    (c >= 'a' && c <= 'z') || c == '.' || c == '_' || c == '-')
                {
                    sb.Append(c);
                }
                else if (changeCharacter)
                {
                    sb.Append(replacement);
                }
            }
            return sb.ToString();
        }

        /// <summary>
        /// The checks run in order: source present, destination absent unless overwrite is allowed,
        /// then destination folder present unless that check is skipped. The first one that fails
        /// sets outErr and returns false. Any exception becomes false, with its message in outErr.
        /// </summary>
        public bool CoreFileCopy(string strInFullPathSource, string strInFullPathDest, ref string outErr, ref bool booOutAbort, bool booInOverwrite = false, bool booInMakeSureNotReadOnly = false, bool booInCompare = false, bool booInIgnoreFolderExist = false)
        {
            try
            {
                if (!File.Exists(strInFullPathSource))
                {
                    outErr = "File does not exist: " + strInFullPathSource;
                    return false;
                }

                if (!booInOverwrite && File.Exists(strInFullPathDest))
                {
                    outErr = "File already exists in destination folder: " + strInFullPathDest;
                    return false;
                }

                string folder = Path.GetDirectoryName(strInFullPathDest);
                if (!booInIgnoreFolderExist && !Directory.Exists(folder))
                {
                    outErr = "Failed to find folder: " + folder;
                    return false;
                }

                File.Copy(strInFullPathSource, strInFullPathDest, booInOverwrite);

                // A second existence check confirms the copy landed before any compare or
                // attribute change.
                if (!File.Exists(strInFullPathDest))
                {
                    outErr = "File failed to copy to destination folder: " + strInFullPathDest;
                    return false;
                }

                // When the compare runs, a byte-identical copy returns true at once and skips the
                // read-only step, while a copy that differs or cannot be compared fails.
                if (booInCompare)
                {
                    bool booDup = false;
                    string errString = "";
                    bool booActuallyDiff = this.CompareFileBytes(strInFullPathSource, strInFullPathDest, ref booDup, ref errString);
                    if (booActuallyDiff)
                    {
                        //SUCCESS
                        return true;
                    }
                    else
                    {
                        if (!booDup)
                        {
                            outErr = "File copy does not match the source: " + strInFullPathDest;
                            return false;
                        }
                    }
                }

                // When this is requested, the result rests on clearing the read-only attribute,
                // which a copy can carry over from a read-only source.
                if (booInMakeSureNotReadOnly)
                {
                    return this.SetReadOnly(strInFullPathDest, false);
                }

                return true;
            }
            catch (Exception ex)
            {
                outErr = ex.Message;
                return false;
            }
        }

        FileStream lFileStr1;
        FileStream lFileStr2;
        /// <summary>
        /// Returns true, and sets booOutDup, only when both paths are given, exist, differ as
        /// strings ignoring case, and hold the same bytes. The early rejections return false and
        /// leave booOutDup as the caller set it, so callers should start it at false, as
        /// CoreFileCopy does.
        /// </summary>
        public bool CompareFileBytes(string strFile1, string strFile2, ref bool booOutDup, ref string errString)
        {
            try
            {
                if (strFile1 == null || strFile1 == "" || strFile2 == null || strFile2 == "")
                {
                    errString = "A";
                    return false;
                }
                if (!File.Exists(strFile1) || !File.Exists(strFile2))
                {
                    errString = "Not IO.File.Exists(strFile1) Or Not IO.File.Exists(strFile2)";
                    errString = "strFile1: " + strFile1 + "strFile2: " + strFile2;
                    return false;
                }
                // A path compared with itself, ignoring case, is refused rather than reported as
                // identical.
                if (strFile1.ToUpper() == strFile2.ToUpper())
                {
                    errString = "strFile1.ToUpper = strFile2.ToUpper.ToUpper ";
                    return false;
                }
                booOutDup = false;
                lFileStr1 = null;
                lFileStr2 = null;
                // Read access shares reading only, so a read-only file compares, while a file that
                // another process holds open for writing makes this throw and return false.
                lFileStr1 = new FileStream(strFile1, FileMode.Open, FileAccess.Read);
                lFileStr2 = new FileStream(strFile2, FileMode.Open, FileAccess.Read);
                if (lFileStr1 == null || lFileStr2 == null)
                {
                    errString = "lFileStr1 Is null Or lFileStr2 Is null";
                    return false;
                }
                // Different lengths settle the answer without reading any content.
                if (lFileStr1.Length != lFileStr2.Length)
                {
                    errString = "lFileStr1.Length=" + lFileStr1.Length.ToString();
                    errString = "lFileStr2.Length=" + lFileStr2.Length.ToString();
                    return false;
                }
                // Bytes are read in step until a pair differs or both streams end, and equal
                // lengths mean both reach -1 together. For "AB" against "AC" the loop stops at 66
                // and 67, so the difference is -1 and the result is false. Identical files stop at
                // -1 and -1, which gives true.
                int i, o;
                do
                {
                    i = lFileStr1.ReadByte(); //read source
                    o = lFileStr2.ReadByte(); //read dest
                } while (i == o && i != -1);
                booOutDup = (i - o) == 0;
                // errString is filled even on a match, then holding the last pair read.
                errString = "lFileStr1Byte=" + i.ToString();
                errString = errString + Environment.NewLine + "lFileStr2Byte=" + o.ToString();
                return booOutDup;
            }
            catch (Exception ex)
            {
                errString = ex.ToString();
                return false;
            }
            finally
            {
                // Whichever streams were opened get closed, including when the second open throws
                // after the first succeeded.
                if (lFileStr1 != null)
                {
                    lFileStr1.Close();
                }
                if (lFileStr2 != null)
                {
                    lFileStr2.Close();
                }
            }
        }

        /// <summary>
        /// Writes the attribute only when it differs from booInStatus; any exception while reading
        /// or setting it returns false.
        /// </summary>
        public bool SetReadOnly(string strInFile, bool booInStatus)
        {
            try
            {
                try
                {
                    System.IO.FileInfo fi = new System.IO.FileInfo(strInFile);
                    if (fi.IsReadOnly != booInStatus)
                    {
                        fi.IsReadOnly = booInStatus;
                    }
                }
                catch (Exception)
                {
                    return false;
                }
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }


        /// <summary>
        /// Result codes: 0 moved, 1 source missing, 2 existing destination could not be moved aside,
        /// 3 destination exists and no overwrite, 4 folder missing, 5 destination never appeared, 6
        /// retries failed (an existing destination is put back), 10 unexpected error. outErr is
        /// passed by value, so callers never see it.
        /// </summary>
        public int CoreFileMove(string strInFullPathSource, string strInFullPathDest, string outErr = "", int intInNoOfTries = 0, bool booInFirstCall = true, bool booInMakeSureNotReadOnly = false, bool checkDestFolder = true, bool overwriteDest = true)
        {
            try
            {
                if (!File.Exists(strInFullPathSource))
                {
                    outErr = "File does not exist: " + strInFullPathSource;
                    return 1;
                }

                // backup stays null unless an existing destination was parked; later steps use it
                // to restore or delete that copy.
                string backup = null;
                if (File.Exists(strInFullPathDest))
                {
                    if (overwriteDest)
                    {
                        // The existing destination is kept aside until the move has succeeded.
                        backup = strInFullPathDest + "." + Guid.NewGuid().ToString("N");
                        // The park name adds a dot and 32 hex digits, so "a.txt" becomes
                        // "a.txt.<32 hex digits>" and will not clash with another file. The
                        // parking goes through this same method with a fresh try count.
                        if (this.CoreFileMove(strInFullPathDest, backup, outErr, 0, false) != 0)
                        {
                            outErr = "Failed to move aside the existing destination: " + strInFullPathDest;
                            return 2;
                        }
                    }
                    else
                    {
                        //fail
                        outErr = "File already exists in destination folder: " + strInFullPathDest;
                        return 3;
                    }
                }

                string folder = Path.GetDirectoryName(strInFullPathDest);
                if (checkDestFolder && !Directory.Exists(folder))
                {
                    outErr = "Failed to find folder: " + folder;
                    return 4;
                }

                bool isBusy = true;
                // Each failed File.Move counts a try, waits 100 ms and hands the retry to a
                // recursive call that carries the count. A call entered with the count already at
                // 5 never runs this loop and returns 5. Its caller then sees a non-zero result,
                // puts any parked destination back and returns 6.
                while (intInNoOfTries < 5 & isBusy)
                {
                    try
                    {
                        File.Move(strInFullPathSource, strInFullPathDest);
                        isBusy = false;
                    }
                    catch (Exception)
                    {
                        isBusy = true;
                        ++intInNoOfTries;
                        Thread.Sleep(100);
                        isBusy = CoreFileMove(strInFullPathSource, strInFullPathDest, "", intInNoOfTries, false, false) != 0;
                        if (isBusy)
                        {
                            if (backup != null)
                            {
                                File.Move(backup, strInFullPathDest);
                            }
                            return 6;
                        }
                    }
                }

                // After a move, up to five checks one second apart wait for the destination to be
                // visible, about five seconds at most. If it never shows, isBusy stays true and
                // the result is 5.
                if (!isBusy)
                {
                    intInNoOfTries = 0;
                    isBusy = true;
                    while (intInNoOfTries < 5 & isBusy)
                    {
                        if (!File.Exists(strInFullPathDest))
                        {
                            ++intInNoOfTries;
                            Thread.Sleep(1000);
                            outErr = "Tried to move file but destiantion file not exists: " + strInFullPathDest;
                        }
                        else
                        {
                            outErr = "";
                            isBusy = false;
                        }
                    }
                }

                if (isBusy)
                { //did not manage to move the file 
                    return 5;
                }
                // The parked copy is removed only after a confirmed move, and the delete's outcome
                // does not change the 0 result.
                if (backup != null)
                {
                    this.CoreFileDelete(backup, ref outErr, false);
                }
                return 0;
            }
            catch (Exception ex)
            {
                // Any unexpected exception, including one raised while putting the parked file
                // back, yields 10.
                outErr = ex.ToString();
                return 10;
            }
            
        }

        /// <summary>
        /// Tries creation up to 100 times, 100 ms apart, so about ten seconds at most. An exception
        /// ends the attempts at once and is swallowed; the answer always comes from a final
        /// existence check.
        /// </summary>
        public bool CoreFolderCreate(string path)
        {
            try
            {
                int i = 0;
                while (!Directory.Exists(path))
                {
                    Directory.CreateDirectory(path);
                    Thread.Sleep(100);
                    i++;
                    if (i == 100)
                    {
                        break;
                    }
                }
            }
            catch (Exception)
            {
            }
            return Directory.Exists(path);
        }

        /// <summary>
        /// Deletes the folder with all its contents and retries the same way as CoreFolderCreate. A
        /// missing folder counts as success.
        /// </summary>
        public bool CoreFolderDelete(string path)
        {
            try
            {
                int i = 0;
                while (Directory.Exists(path))
                {
                    Directory.Delete(path, true);
                    Thread.Sleep(100);
                    i++;
                    if (i == 100)
                    {
                        break;
                    }
                }
            }
            catch (Exception)
            {
            }
            return !Directory.Exists(path);
        }

        /// <summary>
        /// Returns success: true/false
        /// </summary>
        public bool CoreFolderCopy(string folderSrc, string folderDest, bool overWriteFiles = false)
        {
            if (!Directory.Exists(folderSrc))
            {
                return false;
            }

            DirectoryInfo dir = new DirectoryInfo(folderSrc);
            DirectoryInfo destDir = new DirectoryInfo(folderDest);

            // Subfolders are copied first, depth-first, with each destination subfolder made by
            // CreateSubdirectory. The first failure anywhere returns false and leaves what was
            // already copied in place.
            foreach (DirectoryInfo subDir in dir.GetDirectories())
            {
                if (!CoreFolderCopy(subDir.FullName, destDir.CreateSubdirectory(subDir.Name).FullName, overWriteFiles))
                {
                    return false;
                }
            }

            if (!this.CoreFolderCreate(folderDest))
            {
                return false;
            }

            string outErr = "";
            bool booAbort = false;
            foreach (FileInfo file in dir.GetFiles())
            {
                // Read-only clearing is on and byte compare is off, so copied files end up
                // writable. Without overWriteFiles, any existing destination file stops the whole
                // copy.
                if (!CoreFileCopy(file.FullName, System.IO.Path.Combine(destDir.FullName, file.Name), ref outErr, ref booAbort, overWriteFiles, true))
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// With booInRptErrs off, a missing file counts as deleted. Up to five attempts run, each
        /// failed one followed by a one-second wait, and delete exceptions are swallowed so the
        /// final existence check decides.
        /// </summary>
        public bool CoreFileDelete(string strInFullPathSource, ref string outErr, bool booInRptErrs = true)
        {
            try
            {
                int i = 0;
                if (booInRptErrs && !File.Exists(strInFullPathSource))
                {
                    outErr = "File does not exist: " + strInFullPathSource;
                    return false;
                }
                while (File.Exists(strInFullPathSource) && i < 5)
                {
                    try
                    {
                        File.Delete(strInFullPathSource);
                    }
                    catch (Exception)
                    {
                    }
                    if (File.Exists(strInFullPathSource))
                    {
                        Thread.Sleep(1000);
                    }
                    i++;
                }
                if (File.Exists(strInFullPathSource))
                {
                    outErr = "Failed to delete file: " + strInFullPathSource;
                    return false;
                }
                return true;
            }
            catch (Exception ex)
            {
                outErr = ex.ToString();
                return false;
            }
        }


        /// <summary>
        /// Probes whether a folder can be created and written to. It writes a small file named by
        /// the current time to the millisecond, checks that it exists, then deletes it. True means
        /// the write worked; the delete's result is not checked.
        /// </summary>
        public bool CoreFolderQuickTest(string folderIn)
        {
            StreamWriter sr = null;
            try
            {
                if (!Directory.Exists(folderIn))
                {
                    Directory.CreateDirectory(folderIn);
                }
                if (!Directory.Exists(folderIn))
                {
                    return false;
                }
                Thread.Sleep(100);
                string file = Path.Combine(folderIn, DateTime.Now.ToString("yyyyMMddHHmmssfff") + "Athena.tmp");
                sr = new System.IO.StreamWriter(file, false);
                sr.WriteLine(file);
                sr.Close();
                Thread.Sleep(100);
                if (!File.Exists(file))
                {
                    return false;
                }
                string outErr = "";
                this.CoreFileDelete(file, ref outErr, true);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
            finally
            {
                // Closes the writer again on paths that threw before the explicit Close; closing
                // twice is harmless.
                if (sr != null)
                {
                    sr.Close();
                    sr.Dispose();
                    sr = null;
                }
            }
        }
    }
}
