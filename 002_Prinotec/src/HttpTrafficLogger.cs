namespace Prinotec
{
   using System.IO;
   using System.Net.Http;
   using Newtonsoft.Json;
   using Newtonsoft.Json.Linq;

   /// <summary>
   /// HTTP logger
   /// </summary>
   public static class HttpTrafficLogger
   {
      #region Properties

      /// <summary>
      /// Is the logger writing currently
      /// </summary>
      public static bool IsRecording { get; private set; } = false;

      /// <summary>
      /// Current test name
      /// </summary>
      public static string CurrentTestName { get; set; }

      #endregion

      #region Fields

      private static string lastTestName_ = "";
      private static int postCount_ = 0;
      private static JObject jsonHttpData_;

      #endregion


      /// <summary>
      /// Log http request and response
      /// </summary>
      /// <param name="request">http request</param>
      /// <param name="response">http response</param>
      public static void Log(string request, HttpResponseMessage response)
      {
         if (!IsRecording)
         {
            return;
         }

         // The store is created lazily on the first recorded post and kept through Stop and Start,
         // so traffic from several sessions builds up together.
         if (jsonHttpData_ == null)
         {
            jsonHttpData_ = new JObject();
         }

         // convert response to JSON
         var jsonRsp = JToken.Parse(JsonConvert.SerializeObject(response));

         // nest response content text into response.Content.Text
         var responseContent = response.Content.ReadAsStringAsync().Result;
         var text = string.IsNullOrEmpty(responseContent) ? new JValue("") : JToken.Parse(responseContent);
         jsonRsp["Content"]["Text"] = text;

         // initialize if it doesn't exist
         if (jsonHttpData_[CurrentTestName] == null)
         {
            jsonHttpData_[CurrentTestName] = new JObject();
         }

         // begin counting posts for each test
         postCount_ = CurrentTestName == lastTestName_ ? ++postCount_ : 0;
         lastTestName_ = CurrentTestName;

         // add request and response
         jsonHttpData_[CurrentTestName][postCount_.ToString()] = new JObject(new JProperty(request, jsonRsp));
      }

      /// <summary>
      /// Start logging HTTP traffic
      /// </summary>
      public static void Start()
      {
         IsRecording = true;
      }

      /// <summary>
      /// Save logged HTTP traffic in the JSON format
      /// </summary>
      /// <param name="filePath">JSON file path</param>
      public static void Save(string filePath)
      {
         if (!IsRecording)
         {
            return;
         }

         // Before any post has been logged the store is still null, and an empty log is written.
         File.WriteAllText(filePath, (jsonHttpData_ ?? new JObject()).ToString());
      }

      /// <summary>
      /// Stop writing HTTP traffic in a JSON file
      /// </summary>
      public static void Stop()
      {
         IsRecording = false;
      }
   }
}
