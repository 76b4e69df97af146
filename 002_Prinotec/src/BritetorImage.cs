namespace Prinotec
{
    using System;
    using System.Drawing;
    using System.IO;
    using System.Text;
    using Newtonsoft.Json.Linq;

   /// <summary>
   /// Prinotec Image.
   /// </summary>
   public class PlxImage
   {
      /// <summary>
      /// Image object
      /// </summary>
      internal PlxImage(System.Drawing.Image img)
      {
         Image = img;
      }

      /// <summary>
      /// Internal image object
      /// </summary>
      public System.Drawing.Image Image
      {
         get;
         private set;
      }

      /// <summary>
      /// Return binary content of the image
      /// </summary>
      public byte[] Bytes
      {
         get
         {
            using (var stream = new System.IO.MemoryStream())
            {
               // Saving in RawFormat gives the bytes back in the image's original encoding, with
               // no re-encoding to a different format.
               Image.Save(stream, Image.RawFormat);
               return stream.ToArray();
            }
         }
      }

      /// <summary>
      /// Create Image from PNG image data.
      /// </summary>
      /// <param name="imgData">Json with image data</param>
      /// <returns>Image object</returns>
      public static PlxImage CreateImage(JToken imgData)
      {
         var data = imgData["data"];
         if (data == null)
         {
            throw new Exception("JSON for image must contain \"data\" property.");
         }

         // The "data" text is the image's bytes in base64. The stream is left open: the image
         // reads it again for Save and Bytes.
         var ms = new MemoryStream(Convert.FromBase64String(data.ToString()));
         return new PlxImage(Image.FromStream(ms));
      }

      /// <summary>
      /// Save Image to file.
      /// </summary>
      /// <param name="path">Path to image</param>
      public void Save(string path)
      {
         Image.Save(path);
      }
   }
}
