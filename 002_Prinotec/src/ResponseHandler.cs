using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace Prinotec
{
    /// <summary>
    /// Turns JSON replies from the server into proxies, primitives, lists or errors. Any
    /// unsuccessful reply raises PlxScriptingError with the server's extra info.
    /// </summary>
    internal class ResponseHandler
    {
        internal string LastResponse { get; set; }

        readonly PlxProxyFactory factory_;
        readonly PlxProxyServer server_;
        /// <summary>
        /// Maps a JSON "ContentType" name to a constructor for that content. Registering the same
        /// name again replaces the earlier constructor.
        /// </summary>
        readonly Dictionary<string, Func<JToken, object>> jsonCtors_;

        internal ResponseHandler(PlxProxyServer server, PlxProxyFactory factory)
        {
            server_ = server;
            factory_ = factory;
            jsonCtors_ = new Dictionary<string, Func<JToken, object>>();
        }


        // Check whether the type is a number, boolean or string.

        private bool IsPrimitive_(string type)
        {
            // Any type name starting with "enum" counts as primitive, so every enum type is
            // handled like Boolean, Number, Integer or Text.
            return type == "Boolean" ||
                type == "Number" ||
                type == "Integer" ||
                type == "Text" ||
                type.StartsWith("enum");
        }

        // Returns a primitive, a proxy or a list of proxies depending on the type of json attribute

        private object CreateProxyObject_(JToken objData, string propName = null, PlxProxyObject owner = null)
        {
            // A "JSON" entry that is a bare value returns that raw value. An object with a
            // ContentType needs a registered constructor or it throws. Any other "JSON" entry
            // falls through and is built as a proxy, so it must carry guid, type and islistable.
            if (objData["type"].ToString() == "JSON")
            {
                var jsonData = objData["json"];
                if (jsonData is JValue jsonDataAsValue)
                    return jsonDataAsValue.Value;
                if (jsonData["ContentType"] != null)
                {
                    var contentType = jsonData["ContentType"].ToString();
                    if (jsonCtors_.TryGetValue(contentType, out var jsonCtor))
                        return jsonCtor(jsonData);
                    throw new Exception("Constructor " + contentType + " is not registered.");
                }
            }

            // Otherwise we create a proxy

            var guid = objData["guid"].ToString();
            var type = objData["type"].ToString();
            var isListable = objData["islistable"].ToObject<bool>();

            // If owner is null we try to add one
            if (owner == null && objData["ownerguid"] != null)
            {
                // The owner must already be known to the factory, otherwise the property object
                // cannot be attached and the call throws.
                owner = factory_.GetProxyObjectIfExists(objData["ownerguid"].ToString());
                if (owner == null)
                    throw new PlxScriptingError("Missing owner object for property object");
                // If the object already existed but was created without the proper identification parameters,
                // its ownership is not updated so it shouldn't be returned
                else if (factory_.GetProxyObjectIfExists(guid) == null)
                    // This ensures attributes are cached when the property object is created.
                    server_.GetObjectAttributes(owner);
            }

            // The owner's attributes are fetched only when this guid is new to the factory, so the
            // fetch happens once, before the proxy is created.
            return factory_.CreateBritetorProxyObject(guid, type, isListable, propName, owner);
        }

        private object HandleSuccessfulCommand_(JToken cmdFeedback)
        {
            // Gather some relevant return data
            var feedbackObjects = cmdFeedback["returnedobjects"];
            // Precedence is returned objects, then non-empty returned values, then non-empty extra
            // info text, then true. Values are returned as the raw JToken.
            var returnedProxies = CreateProxiesFromReturnedObjects_(feedbackObjects);
            if (returnedProxies != null)
                return returnedProxies;

            var returnedValues = cmdFeedback["returnedvalues"];
            if (returnedValues.HasValues)
                return returnedValues;

            var extraInfo = cmdFeedback["extrainfo"];
            if (extraInfo != null)
            {
                var outputStr = extraInfo.ToString();
                if (outputStr != string.Empty)
                    return outputStr;
            }

            return true;
        }

        private object CreateProxiesFromReturnedObjects_(JToken returnedObjectsData, bool allowOneItemList = false)
        {
            var returnedProxies = new List<object>();
            foreach (var objData in returnedObjectsData)
            {
                object returnedProxy = null;
                // For objects, we create a proxy
                if (objData is JObject)
                    returnedProxy = CreateProxyObject_(objData);
                // Otherwise, we just return the value.
                else
                    returnedProxy = objData;
                returnedProxies.Add(returnedProxy);
            }

            // With no items the result is null, not an empty list. A single item is unwrapped
            // unless allowOneItemList is set, so callers may get one object or a List<object>.
            switch (returnedProxies.Count)
            {
                case 0:  return null;
                case 1:  if (!allowOneItemList) return returnedProxies[0]; break;
            }
            return returnedProxies;
        }

        private PlxProxyObject CreateProxyFromReturnedObject_(JToken objData)
        {
            var proxyReturn = CreateProxyObject_(objData) as PlxProxyObject;
            if (proxyReturn == null)
                return null;
            return proxyReturn;

        }

        private PlxProxyProperty CreateStagedIPProxy_(JToken propData, string propName)
        {
            var guid = propData["guid"].ToString();
            var type = propData["type"].ToString();
            var proxyReturn = factory_.CreateBritetorProxyProperty(guid, type, false, propName);
            // Throws if "value" is not a JSON value, for example an object or array.
            proxyReturn.SetStagedIPValue((propData["value"] as JValue).Value);
            return proxyReturn;
        }

        internal void RegisterJsonCtor(string ctorName, Func<JToken, object> ctor)
        {
            jsonCtors_[ctorName] = ctor;
        }

        // Handle the gui communication from when the script requests a GUI element of the GUI

        internal PlxProxyObject HandleNamedObjectsResponse(JToken objsResponse)
        {
            var success = objsResponse["success"].ToObject<bool>();
            // LastResponse is set before the success check, so it also holds the error text when
            // the call throws.
            LastResponse = objsResponse["extrainfo"].ToString();
            if (success)
                return CreateProxyFromReturnedObject_(objsResponse["returnedobject"]);
            else
            {
                throw new PlxScriptingError("Unsuccessful command: \n" + LastResponse);
            }
        }

        // Get the requested property value, as a proxy, primitive or list of proxies
        internal object GetSinglePropertyValueResponse(JToken responseData, string propName, string ownerType)
        {
            var properties = responseData["properties"];
            if (properties != null)
            {
                var propertyData = properties[propName];
                // Only structured entries have child values. A plain JSON value has none and takes
                // the raw-value branch below.
                if (propertyData != null && propertyData.HasValues) // A property object will have more attributes than just its value, such as a type
                {
                    // For owner types starting with "staged.", primitive properties become staged
                    // proxies that can take input values. Object properties whose value is the
                    // all-zero guid become null. Any other type falls through to the general proxy
                    // path.
                    if (ownerType.StartsWith("staged."))
                    {
                        // In the case of Input properties for Stage Programming ManipulatedObjects, a proxy object will be needed
                        // to specify input values
                        if (IsPrimitive_(propertyData["type"].ToString()))
                            return CreateStagedIPProxy_(propertyData, propName);
                        else if (propertyData["type"].ToString() == "Object")
                        {
                            if (propertyData["value"].ToString() != "{00000000-0000-0000-0000-000000000000}")
                                return CreateProxyObject_(propertyData["value"]);
                            else
                                return null;
                        }
                    }
                    return CreateProxyFromReturnedObject_(propertyData);
                }
                else // A raw value
                {
                    // If propName is missing from "properties", propertyData is null and this line
                    // throws.
                    if (propertyData.ToString() == "{00000000-0000-0000-0000-000000000000}")
                        return null;
                    return (propertyData as JValue).Value;
                }
            }
            return null;
        }

        internal List<object> HandlePropertyValuesResponse(JToken[] responseData, string propName, string[] ownerTypes)
        {
            // Zip stops at the shorter array, so extra responses or owner types are dropped
            // silently.
            return responseData.Zip(ownerTypes,
                (response, ownerType) => GetSinglePropertyValueResponse(response, propName, ownerType)).ToList();
        }

        internal object HandleSelectionResponse(JToken response)
        {
            var selection = response["selection"];
            // allowOneItemList keeps a single selected object as a list. An empty selection, which
            // comes back as null, becomes an empty list.
            object returnedProxies = CreateProxiesFromReturnedObjects_(selection, allowOneItemList: true);

            return returnedProxies == null ? new List<PlxProxyObject>(): returnedProxies is List<object> list_object? list_object.Cast<PlxProxyObject>().ToList(): returnedProxies;
        }

        internal object HandleListResponse(JToken listResponse)
        {
            // Unknown method names and failed calls both end in the throw below.
            if (listResponse["success"].Value<bool>())
            {
                var methodName = listResponse["methodname"].ToString();
                var outputData = listResponse["outputdata"];
                // outputData contains either an object (in the case of an Index) or a list (in the case of a SubList)
                if (methodName == "count")
                    return outputData.ToObject<int>();
                else if (methodName == "sublist")
                    return CreateProxiesFromReturnedObjects_(outputData, allowOneItemList: true);
                else if (methodName == "index")
                    return CreateProxyFromReturnedObject_(outputData);
                else if (methodName == "membersublist")
                {
                    // Only the first member name is used to look up the member's output data.
                    var memberName = listResponse["membernames"][0].ToString();
                    return CreateProxiesFromReturnedObjects_(outputData[memberName], allowOneItemList: true);
                }
                else if (methodName == "memberindex")
                {
                    // MemberIndex with an int value should always be inside a list whose first element is its member name.
                    var memberName = listResponse["membernames"][0].ToString();
                    return CreateProxyFromReturnedObject_(outputData[memberName]);
                }
            }
            throw new PlxScriptingError("Unsuccessful command: \n" + listResponse["extrainfo"].ToString());
        }

        internal MembersCache HandleMembersResponse(JToken responseJson, PlxProxyObject_Abstract owner)
        {
            var proxyCache = new MembersCache(server_);
            var commands = responseJson["commands"];
            if (commands != null)
            {
                foreach (var command in commands)
                {
                    var cmdName = command.ToString();
                    var cmdProxy = factory_.CreateBritetorProxyMethod(server_, owner, cmdName);
                    // A command name that appears twice keeps the last proxy created.
                    proxyCache.Commands[command.ToString()] = cmdProxy;
                }
            }

            var properties = responseJson["properties"];
            if (properties != null)
            {
                // The members of an object property are those of the object it holds now, and
                // belong to that object, not to the property.
                var propOwner = (owner as PlxProxyProperty)?.PlxType == "Object" ? ((PlxProxyProperty)owner).Value as PlxProxyObject : owner as PlxProxyObject;
                foreach (var item in properties)
                {
                    var property = (JProperty)item;
                    var proxy = CreateProxyObject_(properties[property.Name], property.Name, propOwner) as PlxProxyObject;
                    // Entries that do not become proxies, such as raw JSON values, are left out of
                    // the cache.
                    if (proxy != null)
                        proxyCache.Properties[property.Name] = proxy;
                }
            }
            return proxyCache;
        }

        internal object HandleCommandResponse(JToken cmdFeedback)
        {
            var success = cmdFeedback["success"].Value<bool>();

            // LastResponse keeps the extra info from the latest command, whether it succeeded or
            // failed.
            LastResponse = cmdFeedback["extrainfo"].ToString();

            if (success)
                return HandleSuccessfulCommand_(cmdFeedback);
            throw new PlxScriptingError("Unsuccessful command:\n " + LastResponse);
        }

    }
}
