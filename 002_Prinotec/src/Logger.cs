/*
 * Writes one text block per HTTP request to a log file. Each block combines the start time,
 * payload and post number recorded by LogRequestStart with the response passed to LogRequestEnd,
 * so the two calls must come in that order for each request. The target path is fixed at
 * construction, and a temp folder and a timestamped file name fill in whatever part of the path is
 * missing.
 */
namespace Prinotec
{
   using System;
   using System.IO;
   using System.Net.Http;

   internal class Logger
   {
      private readonly string filePath_;
      private readonly bool shouldOverwrite_;
      /// <summary>
      /// Set after the first truncation, so overwrite mode empties the file once per Logger and
      /// appends after that.
      /// </summary>
      private bool isOverwritten_;

      private DateTime requestStartTime_ = DateTime.MinValue;
      private string payload_ = "";
      private int postCount_;

      internal Logger(string logFileInfo = null, bool overwrite = true)
      {
         shouldOverwrite_ = overwrite;
         filePath_ = GetFullPath_(logFileInfo);
      }

      private string GetDefaultLogDir_()
      {
         return Path.Combine(Path.GetTempPath(), "Prinotec.NET_logs");
      }

      private string GetDefaultFileName_()
      {
         // TotalMilliseconds is a double, so the generated name can carry a fractional part.
         var epochTime = (DateTime.UtcNow - new DateTime(1970, 1, 1)).TotalMilliseconds;
         return $"requests_{epochTime}.log";
      }

      private string GetFullPath_(string logFileInfo)
      {
         if (logFileInfo == null)
         {
            return Path.Combine(GetDefaultLogDir_(), GetDefaultFileName_());
         }

         var fileName = Path.GetFileName(logFileInfo);
         var extension = Path.GetExtension(logFileInfo);
         var directory = Path.GetDirectoryName(logFileInfo);

         // A bare name such as "trace" has no directory part, so it goes to the temp log folder as
         // "trace.log".
         if (directory == string.Empty)
         {
            directory = GetDefaultLogDir_();
         }

         // A path ending in a separator has an empty file name, so it gets the timestamped default
         // name inside that directory.
         if (fileName == string.Empty)
         {
            fileName = GetDefaultFileName_();
         }
         else if (extension == string.Empty)
         {
            fileName += ".log";
         }

         return Path.Combine(directory, fileName);
      }

      /// <summary>
      /// Records the start time, payload and post number of a request.
      /// Is called immediately before the request is sent.
      /// </summary>
      public void LogRequestStart(string payload, int postCount)
      {
         requestStartTime_ = DateTime.UtcNow;
         payload_ = payload;
         postCount_ = postCount;
      }

      /// <summary>
      /// Calls right after receiving the server response.
      /// </summary>
      public void LogRequestEnd(HttpResponseMessage response)
      {
         var requestDuration = (DateTime.UtcNow - requestStartTime_).TotalMilliseconds;
         var dateString = DateTime.UtcNow.ToString("o");

         var requestTimeStr =
             $"[{dateString}][{requestDuration}ms][{response.StatusCode}({response.ReasonPhrase})][{response.RequestMessage.RequestUri}]\n";

         var responseString = response.Content.ReadAsStringAsync().Result.Replace("\r\n", "\n");

         var logState = new string[]
         {
            "\n\t========== post #" + postCount_ + " ==========\n",
            requestTimeStr,
            "Payload: " + payload_ + "\n",
            $"Returned Headers: {response.Headers}\n",
            "Returned: \n" + responseString + "\n",
         };

         // Reads as (overwrite and not yet overwritten) or file missing, so a deleted file is
         // created again even in append mode.
         if (shouldOverwrite_ && !isOverwritten_ || !File.Exists(filePath_))
         {
            isOverwritten_ = true;
            // The parent folder is created first because File.Create fails when it does not exist.
            Directory.CreateDirectory(Path.GetDirectoryName(filePath_));
            File.Create(filePath_).Dispose();
         }

         File.AppendAllLines(filePath_, logState);
      }
   }
}
