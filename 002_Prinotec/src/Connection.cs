namespace Prinotec
{
   using System;
   using System.Diagnostics;
   using System.Threading;
   using System.Collections.Generic;
   using System.Linq;
   using System.Net;
   using System.Net.Http;
   using System.Text;
   using System.Text.RegularExpressions;
   using Newtonsoft.Json;
   using Newtonsoft.Json.Linq;

   /// <summary>
   /// Encapuslate the connection with the Prinotec server
   /// </summary>
   internal class Connection
   {
      #region Private Fields

      readonly HttpClient httpClient_;
      readonly string baseAddress_;
      readonly string password_;
      readonly int connectTimeout_;
      readonly ErrorMode errorMode_;
      Logger logger_;
      readonly string JSON_MEDIA_TYPE = "application/json";
      int postCount_;

      #endregion
      #region Constructors

      /// <summary>
      /// Constructor for the encapsulated connection.
      /// </summary>
      /// <param name="address"> Server address </param>
      /// <param name="port"> Server port </param>
      /// <param name="errorMode"> Error mode behaviour </param>
      /// <param name="password"> User password </param>
      /// <param name="requestTimeout"> Maximum time to wait for a request to receive a reply </param>
      /// <param name="connectTimeout"> Maximum time to wait for a connection to be setup </param>
      internal Connection(
          string address,
          long port,
          ErrorMode errorMode,
          string password,
          int requestTimeout,
          int connectTimeout)
      {
         // Timeout is set once here and covers every later request on this client; a request that
         // runs past it throws out of the blocking .Result call.
         httpClient_ = new HttpClient() { Timeout = TimeSpan.FromSeconds(requestTimeout) };
         baseAddress_ = "http://" + address + ":" + port + "/";
         password_ = password;
         connectTimeout_ = connectTimeout;
         errorMode_ = errorMode;
         logger_ = null;

         // The constructor blocks until the server answers or connectTimeout seconds pass. Running
         // out of time throws nothing, so a dead server only shows up on the first real request.
         WaitForServer_();
      }
      #endregion
      #region Private Methods

      /// <summary>
      /// Wait for the server to be ready to receive request
      /// </summary>
      private void WaitForServer_()
      {
         Stopwatch timer = Stopwatch.StartNew();

         // connectTimeout_ is in seconds and the stopwatch counts milliseconds. With 5 the loop
         // polls for about 5000 ms, roughly 50 tries at 100 ms apart.
         while (timer.ElapsedMilliseconds < connectTimeout_ * 1000)
         {
            if (PollConnection_())
            {
               // server is up
               break;
            }

            // otherwise keep polling
            Thread.Sleep(millisecondsTimeout: 100);
         }

         timer.Stop();
      }

      /// <summary>
      /// Poll an arbitrary request to the server to test the connection
      /// </summary>
      /// <returns> True if the request was successful, else false </returns>
      internal bool PollConnection_()
      {
         // An all-zero guid is used only to get some reply from the server. Neither the object nor
         // the data that comes back matters.
         var payload = "{action: {members: ['{00000000-0000-0000-0000-000000000000}']}}";

         // Any exception other than these two passes out of the constructor instead of counting as
         // a failed poll.
         try
         {
            SendRequest_("members", payload);
            return true;
         }
         catch (PlxScriptingError)
         {
            // We have a connection to the server but we don't have the right password
            // Since we're just polling a connection we consider this a success
            return true;
         }
         catch (AggregateException)
         {
            // Server is not up, next poll please
            return false;
         }
      }

      /// <summary>
      /// POST a JSON payload to a particular server sub-address
      /// </summary>
      /// <param name="subAddress"></param>
      /// <param name="payload"></param>
      /// <returns></returns>
      private HttpResponseMessage Post_(string subAddress, string payload)
      {
         // Coalescing null to empty keeps the address well formed when a payload holding "close"
         // is sent with no sub-address.
         if (payload.Contains("close"))
         {
            subAddress = subAddress ?? "";
         }

         string address = baseAddress_ + subAddress;
         var content = new StringContent(payload, Encoding.UTF8, JSON_MEDIA_TYPE);
         // Blocking on .Result wraps transport failures in AggregateException. PollConnection_
         // relies on this to treat a refused connection as "not up yet".
         HttpResponseMessage response = httpClient_.PostAsync(address, content).Result;

         // log after receiving the response
         HttpTrafficLogger.Log(payload, response);

         return response;
      }

      /// <summary>
      /// Post JSON request payload and return the server response
      /// Throw exception if errors were encountered
      /// </summary>
      /// <param name="subAddress">Subserver address</param>
      /// <param name="jsonPayload">Request payload</param>
      /// <returns></returns>
      private HttpResponseMessage SendRequest_(string subAddress, string jsonPayload)
      {
         HttpResponseMessage rsp;

         // With the precondition modifier every request first makes an extra round trip to read
         // the server's exception stack. It bypasses SendRequest_, so that check cannot recurse.
         if (errorMode_.HavePrecondition)
         {// Check for existing error on the server
            var exceptions = RequestExceptions(errorMode_.ShouldClear);
            // The null-conditional length check covers both a null string and an empty one, and
            // only a non-empty report raises.
            if (exceptions?.Length > 0)
            {
               // Intentionally throw exception to be caught by error mode behavior handler
               var error = new PlxScriptingPreconditionError(exceptions);
               // TriggerErrorModeBehaviour_ always throws, so the original request is never sent
               // once a pending server exception has been found.
               TriggerErrorModeBehaviour_(error);
            }
         }

         // send request to server and get the response
         rsp = SendRequestAndGetResponse_(subAddress, jsonPayload);

         // if the response wasn't successful, throw an error
         if (!rsp.IsSuccessStatusCode)
         {
            // Only HTTP 500 goes through retry and error-mode handling. Every other failure status
            // throws at once with just the reason phrase.
            if (rsp.StatusCode == HttpStatusCode.InternalServerError)
            {
               // Try retry opereation if server has a glitch
               // Glitches can appear in Version Control, to update.bis mainly, because the
               // Update call can take long to execute
               HttpResponseMessage retryResponse = RetryRequest_(subAddress, jsonPayload);
               if (retryResponse != null)
               {
                  return retryResponse;
               }

               // By this point the response body has already been decrypted, so it has to be plain
               // JSON holding a "bugreport" field. If the key is missing the indexer returns null
               // and the next line throws a NullReferenceException.
               JObject jsonRsp = JObject.Parse(rsp.Content.ReadAsStringAsync().Result);

               string madException = CleanMadExceptionLog_(jsonRsp["bugreport"].Value<string>() ?? "");
               var err = new PlxScriptingError(rsp.ReasonPhrase + "\n" + madException);
               // This always throws, so the return below is reached only by successful responses.
               TriggerErrorModeBehaviour_(err);
            }
            else
            {
               throw new PlxScriptingError(rsp.ReasonPhrase);
            }
         }

         return rsp;
      }

      /// <summary>
      /// Handle request posting and response getting from/to server with
      /// the handling of encryption/decryption.
      /// </summary>
      /// <param name="subAddress">Subserver address</param>
      /// <param name="jsonPayload">Request payload</param>
      /// <returns></returns>
      private HttpResponseMessage SendRequestAndGetResponse_(string subAddress, string jsonPayload)
      {
         // if the password is not empty, encrypt the payload
         // before sending it to the server
         bool useEncryption = !string.IsNullOrEmpty(password_);
         string message, messageToRecord;
         EncryptionHandler encryptor = null;
         if (useEncryption)
         {
            // A new handler is made for each request, so LastRequestData always belongs to this
            // request's payload.
            encryptor = new EncryptionHandler(password_);
            message = encryptor.Encrypt(jsonPayload);
            // When encryption is on, the logger records the plaintext JSON, including the added
            // ReplyCode, and never the ciphertext.
            messageToRecord = encryptor.LastRequestData;
         }
         else
         {
            message = jsonPayload;
            messageToRecord = message;
         }

         // start logger before making the http request
         postCount_++;
         logger_?.LogRequestStart(messageToRecord, postCount_);

         // post the request to the server and get the (possibly encrypted) response
         HttpResponseMessage rsp = Post_(subAddress, message);
         string dataTxt = rsp.Content.ReadAsStringAsync().Result;

         // if the (returned) data is encrypted, decrypt the response
         if (useEncryption && !string.IsNullOrEmpty(dataTxt))
         {
            // Only JSON replies are decrypted. The server's other content types are passed back
            // untouched.
            if (rsp.Content.Headers.ContentType.MediaType == JSON_MEDIA_TYPE)
            {
               // Decrypt swaps in new content without a media type. Code further on reads the body
               // as text and does not check that header.
               rsp = encryptor.Decrypt(rsp);
            }
         }

         // close the logger after receiving the response
         logger_?.LogRequestEnd(rsp);

         return rsp;
      }

      /// <summary>
      /// Trigger error mode handler
      /// </summary>
      /// <param name="error">Error</param>
      /// <exception cref="PlxScriptingError">Error mode handler couldn't be triggered</exception>
      private void TriggerErrorModeBehaviour_(Exception error)
      {
         // Raise is the only behaviour there is, so any other value reaching here turns into a
         // generic error instead of a handled mode.
         if (errorMode_.ShouldRaise)
         {
            throw error;
         }
         else
         {
            throw new PlxScriptingError("Can not start the chosen error mode behaviour");
         }
      }

      /// <summary>
      /// Retry backend request in Internal Server errors
      /// </summary>
      /// <param name="subAddress"> Subserver address </param>
      /// <param name="jsonPayload"> Request payload </param>
      /// <returns> Result of retried function, or null if function still fails after retry </returns>
      private HttpResponseMessage RetryRequest_(string subAddress, string jsonPayload)
      {
         if (errorMode_.ShouldRetry)
         {
            // Retry the backend function to see if it
            // begins to work
            for (int i = 0; i < 1; i++)
            {
               Thread.Sleep(200);
               // The retry skips the precondition check and does not count as a second error
               // report. If it fails, the first response's body is what gets parsed.
               HttpResponseMessage rsp = SendRequestAndGetResponse_(subAddress, jsonPayload);
               if (rsp.IsSuccessStatusCode)
               {
                  return rsp;
               }
            }
         }

         return null;
      }

      /// <summary>
      ///  Split exception to main thread and thread errors, so that stack trace is
      ///  easier to read in Python and the error itself is more specific.
      /// </summary>
      /// <param name="exception">Exception</param>
      /// <returns> Split exception </returns>
      private string CleanMadExceptionLog_(string exception)
      {
         // Multiline anchors make each "Type: value" line of the report its own match. The greedy
         // first group splits on the last ": " in the line.
         var matches = Regex.Matches(
             exception,
             @"^(.*): (.*)$",
             RegexOptions.Multiline);

         var errorIndicator = new List<string>();
         var lastCallStackWasThreads = false;

         foreach (Match match in matches)
         {
            var exceptionType = match.Groups[1].Value;
            var exceptionValue = match.Groups[2].Value;

            foreach (var exc in PlxConst.MAD_EXCEPTION_ITEMS_TO_KEEP)
            {
               if (exceptionType.Contains(exc))
               {
                  // Once an "Original call stack" line is seen, the roles of main thread and
                  // worker thread are swapped in the stack extraction further down.
                  if (exceptionType.Contains("Original call stack"))
                  {
                     lastCallStackWasThreads = true;
                     // Appending "\r\n" before the split keeps the line ending on the value. When the
                     // text has no ": ", the matched value is kept.
                     var cleanEx = (exceptionType.Replace("Original call stack", "") + "\r\n").Split(new string[] { ": " }, 2, StringSplitOptions.None);
                     exceptionType = cleanEx[0];
                     exceptionValue = cleanEx.Length > 1 ? cleanEx[1] : exceptionValue;
                  }

                  errorIndicator.Add($"{exceptionType}\t:\t{exceptionValue}");
               }

            }
         }

         var listToString = string.Join("\n", errorIndicator);

         // find the main and thread error messages
         var main = lastCallStackWasThreads ? "thread" : "main thread";
         var thread = lastCallStackWasThreads ? "main thread" : "thread";

         // This grabs the text from the first "main ..." header up to the next thread header. If
         // there is no match, Groups[0] is empty and only the summary list is returned.
         var errorStackPatt = Regex.Match(exception, $@"{main} .*?:.*?{thread}", RegexOptions.Singleline);

         return $"{listToString}\n\n{errorStackPatt.Groups[0].Value.Replace("\r\n" + thread, "")}";


      }
      #endregion

      #region Public Methods
      /// <summary>
      /// Start logging
      /// </summary>
      /// <param name="logFilePath">Log file path</param>
      /// <param name="overwrite">Should log file can be overwritten or not</param>
      internal void EnableLogging(string logFilePath = null, bool overwrite = true)
      {
         logger_ = new Logger(logFilePath, overwrite);
      }

      /// <summary>
      /// Stop logging
      /// </summary>
      internal void DisableLogging()
      {
         logger_ = null;
      }

      /// <summary>
      /// Server name
      /// </summary>
      /// <returns>Server name</returns>
      internal string RequestServerName()
      {
         var payload = "{action: {members: ['{00000000-0000-0000-0000-000000000000}']}}";

         var response = SendRequestAndGetResponse_("members", payload);

         return response.Headers.Server.ToString();
      }

      /// <summary>
      /// Text for a single-quoted string of a request body: a \ or ' inside it after a \.
      /// </summary>
      private static string Escape_(string text) => text.Replace("\\", "\\\\").Replace("'", "\\'");

      /// <summary>
      /// Request create(new), open or save environment action
      /// </summary>
      /// <param name="envName">Environment name</param>
      /// <param name="fileName">File name</param>
      /// <returns> Result enviroment status message </returns> 
      internal string RequestEnvironment(string envName, string fileName = "")
      {
         var payload = "{action: {name: '" + envName + "', filename: '" + Escape_(fileName) + "'}}";
         var response = SendRequest_("environment", payload);

         return response.ReasonPhrase;
      }

      /// <summary>
      /// Request one or multiple objects based on guid.
      /// </summary>
      /// <param name="guids">Guuid's of the requested objects.</param>
      /// <returns> Object data in JToken json object </returns>
      internal JToken RequestMembers(params string[] guids)
      {
         // The guids are joined with ", " inside one pair of quotes, so several guids travel as
         // one string, unlike the per-item quoting in the other requests.
         var payload = "{action: {members: ['" + string.Join(", ", guids) + "']}}";
         var response = SendRequest_("members", payload);

         return JToken.Parse(response.Content.ReadAsStringAsync().Result);
      }

      /// <summary>
      /// Request one or multiple objects based on name.
      /// </summary>
      /// <param name="objNames">Name of the requested objects.</param>
      /// <returns> Object data in JToken json object </returns>
      internal JToken RequestNamedObjects(params string[] objNames)
      {
         var payload = "{action: {namedobjects: ['" + string.Join("', '", objNames.Select(Escape_)) + "']}}";
         var response = SendRequest_("namedobjects", payload);

         return JToken.Parse(response.Content.ReadAsStringAsync().Result);
      }

      /// <summary>
      /// Request object's property information from the server.
      /// </summary>
      /// <param name="objects">Object(s)</param>
      /// <param name="propname">Property name</param>
      /// <returns> List of Property Definition (guid, name) </returns>
      internal JToken RequestPropertyValues(string[] ownerGuids,
                                                    string propName,
                                                    string phaseGuid = "")
      {
         var payload_ownerlst = "[" + string.Join(", ",
                ownerGuids.Select((ownerGuid) => "{owner: '" + ownerGuid + "', " +
                                                     "propertyname: '" + propName + "', " +
                                                     "phaseguid: '" + phaseGuid + "'}")) + "]";
         var payload = "{action: {propertyvalues: " + payload_ownerlst + "}}";
         var response = SendRequest_("propertyvalues", payload);

         return JToken.Parse(response.Content.ReadAsStringAsync().Result);
      }


      /// <summary>
      /// Request objects from the server via guid or ordinal index.
      /// </summary>
      /// <param name="listableQuery">Is made of list-guid and search start (possibely end) index.</param>
      /// <returns> List of Property Definition (guid, name) </returns>
      internal JToken RequestList(params Dictionary<string, string>[] listableQuery)
      {
         // Each dictionary becomes one JSON object. Keys and values are written raw, so string
         // values have to arrive with their quotes already on.
         var queryMem = string.Join("}, {", listableQuery.Select(x => string.Join(", ", x.Select(xx => xx.Key + ": " + xx.Value))));
         var payload = "{action: {listqueries: [{" + queryMem + "}]}}";

         var response = SendRequest_("list", payload);

         return JToken.Parse(response.Content.ReadAsStringAsync().Result);
      }

      /// <summary>
      /// Request command execution.
      /// </summary>
      /// <param name="cmds"> Commands </param>
      /// <returns> List of Property Definition (guid, name) </returns>
      internal JToken RequestCommands(params string[] cmds)
      {
         var quotedCmds = $"'{string.Join("', '", cmds.Select(Escape_))}'";
         var payload = $"{{action: {{commands: [{quotedCmds}]}}}}";

         var response = SendRequest_("commands", payload);

         return JToken.Parse(response.Content.ReadAsStringAsync().Result);
      }

      /// <summary>
      /// Get or peek the last exception on the server's exception stack
      /// </summary>
      /// <param name="clear">true to get, false to peek</param>
      /// <returns>Exception string</returns>
      internal string RequestExceptions(bool clear = true)
      {
         var payload = "{action: {name: '" + (clear ? "getlast" : "peeklast") + "'}}";

         // Calling SendRequestAndGetResponse_ directly avoids the precondition check, which itself
         // calls this method.
         var response = SendRequestAndGetResponse_("exceptions", payload);

         var json = JObject.Parse(response.Content.ReadAsStringAsync().Result);
         // Only the last entry is read. A missing "exceptions" key or an empty array throws here
         // rather than returning an empty string.
         JValue exceptionValue = (JValue)json["exceptions"].Last;
         string exception = exceptionValue.Value<String>();
         // An empty stack means no error: that gives an empty string, not an empty report.
         return string.IsNullOrEmpty(exception) ? "" : CleanMadExceptionLog_(exception);
      }

      /// <summary>
      /// Request enumeration from the server.
      /// </summary>
      /// <param name="guids"> Guid(s) </param>
      /// <returns> List of Property Definition (guid, name) </returns>
      internal JToken RequestEnumeration(string[] guids)
      {
         var cmdGuids = String.Join("', '", guids);
         var payload = "{action: {enumeration: ['" + cmdGuids + "']}}";
         var response = SendRequest_("enumeration", payload);

         return JToken.Parse(response.Content.ReadAsStringAsync().Result);
      }

      /// <summary>
      /// Request selection action to the server.
      /// </summary>
      /// <param name="cmd"> Command (read, write)</param>
      /// <param name="guids"> Guid(s) </param>
      /// <returns> List of Property Definition (guid, name) </returns>
      internal JToken RequestSelection(string cmd, string[] guids)
      {
         // An empty guid array gives "objects: []" and not a list holding one empty string.
         var cmdGuids = guids.Count() > 0 ? "\"" + string.Join("\", \"", guids) + "\"" : "";
         var payload = "{action: {name: \"" + cmd + "\", objects: [" + cmdGuids + "]}}";
         var response = SendRequest_("selection", payload);

         return JToken.Parse(response.Content.ReadAsStringAsync().Result);
      }

      /// <summary>
      /// Request tokenization (get suggestions for command)
      /// </summary>
      /// <param name="command"> Command name </param>
      /// <returns> List of suggested commands </returns>
      internal JToken RequestTokenizer(string command)
      {
         var payload = "{action: {tokenize: ['" + Escape_(command) + "']}}";
         var response = SendRequest_("tokenizer", payload);

         return JToken.Parse(response.Content.ReadAsStringAsync().Result);
      }
      #endregion
   }
}
