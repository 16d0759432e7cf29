// Stand-in for the OCR engine: the full-text processor that takes a batch of the session, reads each
// page of each document not yet converted and stores the page's text beside its image (<image>.txt).
// The recognition is handed on to the `tesseract` program (Debian's tesseract-ocr): its word
// confidences, weighted by word length, split a page's characters into recognised characters and errors.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using Galtarix.Ascent;

namespace Galtarix.AscOCR
{
    public delegate void BatchEventHandler(Batch batch, ref bool suspend);
    public delegate void DocumentOpenedEventHandler(KCDocument document, bool completed, ref bool suspend);
    public delegate void DocumentEventHandler(KCDocument document, ref bool suspend);
    public delegate void PageConvertedEventHandler(KCDocument document, Page page, int characters, int errors, ref bool suspend);
    public delegate void PageConversionEventHandler(KCDocument document, Page page, int percentComplete, int seconds, ref bool suspend);
    public delegate void DocumentErrorEventHandler(KCDocument document, string message, ref bool suspend);
    public delegate void ErrorEventHandler(string message, ref bool suspend);

    public interface IBatchProcessor
    {
        /// <summary>Processes the next batch waiting in the session; false when there was none or the run stopped.</summary>
        bool ProcessNextBatch(Session session);

        /// <summary>Processes the batch of this id; false when it does not wait or the run stopped.</summary>
        bool ProcessBatch(Session session, int batchId);
    }

    public class OCRProcessor : IBatchProcessor
    {
        public event BatchEventHandler AfterBatchOpened;
        public event DocumentOpenedEventHandler AfterDocumentOpened;
        public event PageConversionEventHandler DuringPageConversion;
        public event PageConvertedEventHandler AfterPageConverted;
        public event DocumentEventHandler AfterDocumentConverted;
        public event DocumentEventHandler AfterDocumentCompressed;
        public event DocumentErrorEventHandler DocError;
        public event BatchEventHandler BeforeBatchClosed;
        public event ErrorEventHandler Error;
        public event ErrorEventHandler FinalError;

        /// <summary>The recognition program.</summary>
        public string Engine { get; set; } = "tesseract";

        public bool ProcessNextBatch(Session session)
        {
            Batch batch = session.OpenNextBatch();
            return batch != null && Process(batch);
        }

        public bool ProcessBatch(Session session, int batchId)
        {
            Batch batch = session.OpenBatch(batchId);
            if (batch == null)
            {
                bool suspend = false;
                Error?.Invoke(string.Format("Batch {0} does not wait for OCR full text.", batchId), ref suspend);
                return false;
            }
            return Process(batch);
        }

        private bool Process(Batch batch)
        {
            bool suspend = false;
            bool failed = false;
            AfterBatchOpened?.Invoke(batch, ref suspend);
            foreach (KCDocument document in batch.Documents)
            {
                if (suspend) break;
                bool completed = document.Converted;
                AfterDocumentOpened?.Invoke(document, completed, ref suspend);
                if (completed || suspend) continue;
                try
                {
                    foreach (Page page in document.Pages)
                    {
                        DuringPageConversion?.Invoke(document, page, 0, 0, ref suspend);
                        if (suspend) break;
                        Stopwatch watch = Stopwatch.StartNew();
                        int characters, errors;
                        File.WriteAllText(page.TextFile, Recognize(page.ImageFile, out characters, out errors));
                        DuringPageConversion?.Invoke(document, page, 100, (int)watch.Elapsed.TotalSeconds, ref suspend);
                        AfterPageConverted?.Invoke(document, page, characters, errors, ref suspend);
                        if (suspend) break;
                    }
                    if (suspend) break;
                    document.Converted = true;
                    AfterDocumentConverted?.Invoke(document, ref suspend);
                }
                catch (Win32Exception e)
                {
                    // The engine cannot run at all: the batch goes back to the queue and the run ends.
                    FinalError?.Invoke(string.Format("The OCR engine {0} could not start: {1}", Engine, e.Message), ref suspend);
                    batch.Close(BatchState.Ready);
                    return false;
                }
                catch (IOException e)
                {
                    failed = true;
                    DocError?.Invoke(document, e.Message, ref suspend);
                }
            }
            if (suspend)
            {
                batch.Close(BatchState.Ready);
                return false;
            }
            BeforeBatchClosed?.Invoke(batch, ref suspend);
            batch.Close(failed ? BatchState.Error : BatchState.Complete);
            return true;
        }

        /// <summary>Reads an image with the engine: its text by lines, and its characters split by confidence.</summary>
        private string Recognize(string imageFile, out int characters, out int errors)
        {
            if (!File.Exists(imageFile)) throw new FileNotFoundException("The page image " + imageFile + " is missing.");
            var start = new ProcessStartInfo(Engine, "\"" + imageFile + "\" stdout tsv")
            {
                UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true
            };
            string output, messages;
            using (System.Diagnostics.Process process = System.Diagnostics.Process.Start(start))
            {
                var error = process.StandardError.ReadToEndAsync();
                output = process.StandardOutput.ReadToEnd();
                process.WaitForExit();
                messages = error.Result;
                if (process.ExitCode != 0) throw new IOException("The page " + imageFile + " could not be read: " + messages.Trim());
            }
            // TSV columns: level page block par line word left top width height conf text; level 5 is a word.
            int length = 0;
            double weighted = 0;
            var lines = new List<string>();
            string current = null;
            foreach (string[] cols in output.Split('\n').Skip(1).Select(l => l.TrimEnd('\r').Split('\t')))
            {
                if (cols.Length < 12 || cols[0] != "5" || cols[11].Trim().Length == 0) continue;
                string line = cols[2] + "." + cols[3] + "." + cols[4];
                if (line != current) { lines.Add(cols[11]); current = line; }
                else lines[lines.Count - 1] += " " + cols[11];
                length += cols[11].Length;
                weighted += cols[11].Length * Math.Max(0, double.Parse(cols[10], CultureInfo.InvariantCulture)) / 100;
            }
            characters = (int)Math.Round(weighted);
            errors = length - characters;
            return string.Join(Environment.NewLine, lines) + Environment.NewLine;
        }
    }
}
