namespace Prinotec
{
   using System.Net.Http;
   using Newtonsoft.Json;
   using Newtonsoft.Json.Linq;

   internal class EncryptionHandler
   {
      #region Private Fields
      readonly string password_;
      #endregion
      #region Constructors
      /// <summary>
      /// Constructor for the EncryptionHandler class.
      /// </summary>
      /// <param name="password"> User password </param>
      public EncryptionHandler(string password)
      {
         password_ = password;
      }
      #endregion
      #region Public Properties
      /// <summary>
      /// String representing the json from the last encoded request.
      /// </summary>
      public string LastRequestData { get; private set; }
      #endregion
      #region Public Methods
      /// <summary>
      /// Encrypts the Json payload and return a new json payload that is
      /// the encrypted version of the original payload for posting.
      /// </summary>
      /// <param name="payload"> Original json payload </param>
      /// <returns> json payload with encrypted version of the original payload </returns>
      public string Encrypt(string payload)
      {
         // The payload has to be valid JSON to JObject. The unquoted keys used by Connection are
         // accepted by Newtonsoft's parser.
         JObject jsonPayload = JObject.Parse(payload);
         if (jsonPayload.ContainsKey("Code"))
         {
            throw new EncryptionError($"Payload must not have a reply code before encrypting");
         }

         // A fresh guid is made on every call, so two encryptions of the same payload never
         // produce the same plaintext.
         var replyCode = System.Guid.NewGuid().ToString();
         jsonPayload["ReplyCode"] = replyCode;
         string requestDataJson = jsonPayload.ToString(Formatting.None);
         LastRequestData = requestDataJson;
         // BlowFish hands back the code through the out parameter. It is sent next to the
         // ciphertext and the server needs it to decrypt.
         string encRequestData = BlowFish.Encrypt(requestDataJson, password_, out string code);

         var enc = new JObject
         {
            ["Code"] = code,
            ["RequestData"] = encRequestData,
         };

         return enc.ToString(Formatting.None);
      }
      /// <summary>
      /// Decrypts the Json payload returned by the server and set it
      /// in the response content.
      /// </summary>
      /// <param name="response"> Server response </param>
      /// <returns> Server response with the decrypted payload </returns>
      public HttpResponseMessage Decrypt(HttpResponseMessage response)
      {
         var dataTxt = response.Content.ReadAsStringAsync().Result;
         var dataJson = JObject.Parse(dataTxt);

         // The server replies under "Response", not "RequestData". A reply missing either key
         // throws a NullReferenceException here.
         string encryptedData = dataJson["Response"].Value<string>();
         string code = dataJson["Code"].Value<string>();
         string jsonData = BlowFish.Decrypt(encryptedData, code, password_);
         // The new content has no JSON media type set.
         HttpContent newContent = new StringContent(jsonData);
         response.Content = newContent;

         return response;
      }
      #endregion
   }
}
