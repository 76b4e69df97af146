namespace Prinotec
{

   /// <summary>
   /// Britetor PropertyList object with verified phase.
   /// </summary>
   internal class BritetorStagedIPList
   {
      readonly BritetorProxyServer server_;
      readonly BritetorProxyObjectListable listableParent_;
      readonly string propertyName_;

      internal BritetorStagedIPList(
          BritetorProxyServer server,
          BritetorProxyObjectListable listableParent,
          string propertyName)
      {
         server_ = server;
         listableParent_ = listableParent;
         propertyName_ = propertyName;
      }

      /// <summary>
      /// Each lookup builds a new BritetorPropertyList with an empty owner cache, so caching
      /// happens only within one returned list.
      /// </summary>
      public BritetorPropertyList this[BritetorProxyObject phaseObject]
      {
         get
         {
            return new BritetorPropertyList(server_, listableParent_, propertyName_, phaseObject);
         }
      }
   }
}
