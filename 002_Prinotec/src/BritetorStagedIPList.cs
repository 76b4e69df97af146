namespace Prinotec
{

   /// <summary>
   /// Britetor PropertyList object with verified phase.
   /// </summary>
   public class PlxStagedIPList
   {
      readonly PlxProxyServer server_;
      readonly PlxProxyObjectListable listableParent_;
      readonly string propertyName_;

      internal PlxStagedIPList(
          PlxProxyServer server,
          PlxProxyObjectListable listableParent,
          string propertyName)
      {
         server_ = server;
         listableParent_ = listableParent;
         propertyName_ = propertyName;
      }

      /// <summary>
      /// Each lookup builds a new PlxPropertyList with an empty owner cache, so caching
      /// happens only within one returned list.
      /// </summary>
      public PlxPropertyList this[PlxProxyObject phaseObject]
      {
         get
         {
            return new PlxPropertyList(server_, listableParent_, propertyName_, phaseObject);
         }
      }
   }
}
