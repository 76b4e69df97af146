using System;
using System.Collections.Generic;
using System.Collections.Concurrent;
using System.Linq;
using System.Net.Http;
using System.Text.RegularExpressions;
using Newtonsoft.Json.Linq;

namespace Prinotec
{
    /// <summary>
    /// A connection to a running scripting server. Serves as the entry point to all Proxy objects.
    /// </summary>
    public class PlxProxyServer
    {
        /// <summary>
        /// The connection this server uses to send and receive data
        /// </summary>
        private readonly Connection connection_;

        /// <summary>
        /// The global object of the server
        /// </summary>
        private readonly PlxProxyGlobal globalObject_;

        /// <summary>
        /// Handles parsing our server's responses.
        /// </summary>
        private readonly ResponseHandler responseHandler_;

        /// <summary>
        /// The factory that will be used by the server to construct proxy objects.
        /// </summary>
        private readonly PlxProxyFactory proxyFactory_;

        /// <summary>
        /// Handles pre-processing of commands sent to the server.
        /// </summary>
        private readonly InputProcessor inputProcessor_;

        /// <summary>
        /// Keeps track of error mode
        /// </summary>
        private readonly ErrorMode errorMode_;

        /// <summary>
        /// The proxies_ that should have its cache reset next time connect to server
        /// </summary>
        private readonly List<PlxProxyObjectMaterial> proxiesToReset_;

        /// <summary>
        /// Cache for the proxies returned by GetNamedObject
        /// </summary>
        private readonly Dictionary<string, PlxProxyObject> globalsCache_;

        /// <summary>
        /// Cache for values returned by GetObjectsProperty
        /// </summary>
        private readonly Dictionary<string, object> valuesCache_;

        /// <summary>
        /// Cache for list returned by GetObjectsProperty
        /// </summary>
        private readonly Dictionary<string, object> listablesCache_;

        /// <summary>
        /// Cached full name of the server
        /// </summary>
        private string serverName_;

        /// <summary>
        /// Whether or not caching is allowed
        /// </summary>
        private bool allowCaching_;

        /// <summary>
        /// Establishes and stores a connection with the scripting server.
        /// </summary>
        /// <param name="host">The location of the server.</param>
        /// <param name="port">The port of the server.</param>
        /// <param name="errorModeArgs">The error mode of the proxy server's actions.</param>
        /// <param name="password">The password of the server.</param>
        /// <param name="requestTimeout">request timeout in second</param>
        /// <param name="connectTimeout">connect timeout in seconds</param>
        /// <param name="allowCaching">If this flag is true, the abstract proxy will cache its attributes.</param>
        public PlxProxyServer(string host = "localhost", long port = 10000, string password = "", int requestTimeout = 60, int connectTimeout = 5,
            bool allowCaching = true, params string[] errorModeArgs)
        {
            // Members that can be created directly
            errorMode_ = new ErrorMode(errorModeArgs);
            // The connection shares the ErrorMode instance, so both use the same error-handling
            // settings.
            connection_ = new Connection(host, port, errorMode_, password, requestTimeout, connectTimeout);
            inputProcessor_ = new InputProcessor();
            allowCaching_ = allowCaching;
            serverName_ = null;

            // Members that must be created through a factory
            proxyFactory_ = new PlxProxyFactory(this, connection_);
            // The response handler needs this server and the factory to build proxies from
            // replies, so it is created after both.
            responseHandler_ = new ResponseHandler(this, proxyFactory_);
            // The global proxy is made by the factory only once the factory exists; it is not
            // rebuilt after a session reset.
            globalObject_ = proxyFactory_.CreateGlobalProxy();

            // PlxProxy_ will need to be added to this list by their constructors
            proxiesToReset_ = new List<PlxProxyObjectMaterial>();

            // The caches must exist before ResetCaches_ runs, because it clears them.
            globalsCache_ = new Dictionary<string, PlxProxyObject>();
            valuesCache_ = new Dictionary<string, object>();
            listablesCache_ = new Dictionary<string, object>();
            // proxiesToReset_ is still empty at this point, so this call only clears the new,
            // empty dictionaries.
            ResetCaches_();

            // Replies whose content type is "image/png" are built into PlxImage objects.
            responseHandler_.RegisterJsonCtor("image/png", PlxImage.CreateImage);
        }

        /// <summary>
        /// The global object of the server.
        /// </summary>
        public dynamic GlobalObject => globalObject_;

        /// <summary>
        /// The selection of the server, made on first use.
        /// </summary>
        public Selection Selection => selection_ ?? (selection_ = new Selection(this));

        private Selection selection_;

        /// <summary>
        /// Communicates with our server to retrieve the name of the scripting server application.
        /// </summary>
        public string FullName
        {
            get
            {
                // The name is asked of the server only once and then kept, even across New, Open
                // and Close.
                if (serverName_ == null)
                    serverName_ = connection_.RequestServerName();

                return serverName_;
            }
        }

        /// <summary>
        /// Returns the name of the server based on the known FullName.
        /// </summary>
        public string Name
        {
            get
            {
                // The 2D check runs before the 3D check; a name that contains neither gives
                // "PRINOTEC N/A".
                if (FullName.Contains("PRINOTEC 2D"))
                    return "PRINOTEC 2D";
                if (FullName.Contains("PRINOTEC 3D"))
                    return "PRINOTEC 3D";

                return "PRINOTEC N/A";
            }
        }

        /// <summary>
        /// Provides text-based access to the last response received by this server.
        /// </summary>
        public string LastResponse => responseHandler_.LastResponse;

        /// <summary>
        /// Gets the softwares main version number through the server's full name
        /// </summary>
        public string MajorVersion => Regex.Match(this.FullName, @"(\d*)\.(\d*).(\d*)\.(\d*)").Groups[1].Value;

        /// <summary>
        /// Gets the softwares revision number through the server's full name
        /// </summary>
        public string MinorVersion => Regex.Match(this.FullName, @"(\d*)\.(\d*).(\d*)\.(\d*)").Groups[2].Value;

        /// <summary>
        /// Whether or not caching is allowed
        /// </summary>
        public bool AllowCaching
        {
            get
            {
                return allowCaching_;
            }

            set
            {
                // Switching caching on or off clears every cache, so values stored under the old
                // setting are not served afterwards.
                if (allowCaching_ != value)
                {
                    allowCaching_ = value;
                    ResetCaches_();
                }
            }
        }

        /// <summary>
        /// Whether the server is still connected or not.
        /// </summary>
        public bool Active => connection_.PollConnection_();

        /// <summary>
        /// <c>true</c> if the server is running PRINOTEC 2D.
        /// </summary>
        public bool Is2d => Name == "PRINOTEC 2D";

        /// <summary>
        /// <c>true</c> if the server is running PRINOTEC 3D.
        /// </summary>
        public bool Is3d => Name == "PRINOTEC 3D";

        #region Uncached Access Points

        /// <summary>
        /// Will request the server object with given name. Never uses cache.
        /// </summary>
        /// <param name="objName"> same as the name of a global variable in the server </param>
        /// <returns> A proxy object to the server object. </returns>
        private PlxProxyObject GetNamedObjectNoCache_(string objName)
        {
            var response = connection_.RequestNamedObjects(objName);
            // The reply is indexed by the requested name, so it throws if the server leaves that
            // name out of "namedobjects".
            var objFeedback = response["namedobjects"][objName];
            return responseHandler_.HandleNamedObjectsResponse(objFeedback);
        }

        /// <summary>
        /// Will request noncahced properties.Used internally by caching methods. Never uses cache.
        /// </summary>
        /// <param name="owners">The proxy objects we are querying </param>
        /// <param name="name">name of property we are querying </param>
        /// <param name="phaseObj">Optional. If proxyObject is phase-dependent, this phase object must also be provided.</param>
        /// <returns>Answers the asked property for each owner in the list</returns>
        private List<object> GetObjectsPropertyNoCache_(PlxProxyObject[] owners, string name, PlxProxyObject phaseObj = null)
        {
            var ownerGuids = owners.Select(owner => owner.Guid).ToArray();

            var response = connection_.RequestPropertyValues(ownerGuids, name, phaseObj?.Guid);
            var queries = response["queries"];
            // Results are matched to owners by position: the query at index i is read under the
            // guid of owner i.
            var queryStates = ownerGuids.Select((ownerGuid, index) => queries[index][ownerGuid]).ToArray();
            return responseHandler_.HandlePropertyValuesResponse(queryStates, name, owners.Select(owner => owner.PlxType).ToArray());
        }

        /// <summary>
        /// Handling error and responses from server regarding requested List method.<br />Used internally by listproxy objects' methods.
        /// </summary>
        /// <param name="listableObj"> The list with the method </param>
        /// <param name="methodName"> name of method to call </param>
        /// <param name="startIndex"> optinal. If range is needed this shall be set to lower range </param>
        /// <param name="stopIndex"> optional, only used if range needed. </param>
        /// <param name="propertyName"> optional. Only used by methods that take propertyname as arguments. E.g. ListOfStageConstructions.SetNumbers‌​. </param>
        /// <returns></returns>
        private object CallListableMethodNoCache_(IPlxProxyListable listableObj, string methodName, int startIndex = -1,
            int stopIndex = -1, string propertyName = "")
        {
            // Values are wrapped in single quotes, as the server expects quoted literals, e.g.
            // startindex 3 becomes "'3'".
            var query = new Dictionary<string, string>
            {
                ["guid"] = "'" + listableObj.Guid + "'",
                ["method"] = "'" + methodName + "'"
            };
            // -1 means no index, so that bound is left out of the query. The same goes for an
            // empty property name.
            if (startIndex != -1)
                query["startindex"] = "'" + startIndex.ToString() + "'";
            if (stopIndex != -1)
                query["stopindex"] = "'" + stopIndex.ToString() + "'";
            if (propertyName != "")
                query["membernames"] = "['" + propertyName + "']";

            var result = connection_.RequestList(query);
            // Only the first list query of the reply is handled.
            return responseHandler_.HandleListResponse(result["listqueries"][0]);
        }
        #endregion

        #region Cache methods
        /// <summary>
        /// Resets all caches.
        /// </summary>
        private void ResetCaches_()
        {
            // reset caches of all proxies
            foreach (var proxyMat in proxiesToReset_)
                proxyMat.ResetCache();

            // reset caches of globals, value lists and direct calls
            globalsCache_.Clear();
            // Value and list results can change whenever a command runs, so they are cleared
            // together with the globals.
            valuesCache_.Clear();
            listablesCache_.Clear();
        }

        /// <summary>
        /// Calls the server with the given command and handles the answer.
        /// </summary>
        /// <param name="cmd"> The command to call through to the scripting server </param>
        /// <returns> Whatever the server responded with </returns>
        private object CallAndHandleCommand_(string cmd)
        {
            var answers = CallAndHandleCommands(cmd);
            if (answers.Count > 0)
                return answers[0];
            else
                return null;
        }

        /// <summary>
        /// Resets the caches and sends the commands to the server.<br />For handled answers, use CallAndHandleCommands instead.
        /// </summary>
        /// <param name="cmds"> The command to send to the server. </param>
        /// <returns> the server response to the commands </returns>
        private JToken CallCommands_(params string[] cmds)
        {
            // Any command may change server state, so the caches are cleared before it is sent.
            ResetCaches_();
            return connection_.RequestCommands(cmds)["commands"];
        }

        /// <summary>
        /// Tries to retrive value in cache, and uses callback if not present in cache.
        /// </summary>
        /// <typeparam name="T"> type of callback </typeparam>
        /// <param name="key"> the key  that would be the key in cache </param>
        /// <param name="cache"> the cache </param>
        /// <param name="funcNoCache"> the function to call if key is not in cache </param>
        /// <returns></returns>
        private T GetWithCache_<T>(string key, Dictionary<string, T> cache, Func<T> funcNoCache)
        {
            T value;
            // A cached value is returned even if caching has since been turned off; switching
            // AllowCaching clears the caches, which keeps the two in step.
            if (cache.TryGetValue(key, out value))
                return value;
            else
                value = funcNoCache();
            // With caching off, the value is still fetched and returned but not stored.
            if (AllowCaching)
                cache[key] = value;

            return value;
        }

        #endregion

        #region Cached Access Points


        /// <summary>
        /// Gets the individual properties of a ProxyObject from the server. Will call to the server only if the object is not cached.
        /// </summary>
        /// <param name="owners">The proxyObject we are querying.</param>
        /// <param name="propertyName">name of property we are querying </param>
        /// <param name="phaseObj">Optional. If proxyObject is phase-dependent, this phase object must also be provided.</param>
        /// <returns>the value of the property or a proxyobject or graph data/x,y pairs for PlaxisushedCurve, chart or image</returns>
        internal List<dynamic> GetObjectsProperty(PlxProxyObject[] owners, string propertyName, PlxProxyObject phaseObj = null)
        {
            // The key joins the owner guids with spaces, then appends the property name and the
            // phase guid without a separator. For example, guids "a" and "b" with property "X"
            // give "a bX".
            var key = string.Join(" ", owners.Select(owner => owner.Guid)) + propertyName + phaseObj?.Guid;
            return (List<dynamic>)GetWithCache_(key, valuesCache_, () => GetObjectsPropertyNoCache_(owners, propertyName, phaseObj));
        }

        /// <summary>
        /// Gets the property value of a specific object.
        /// </summary>
        /// <param name="owner"> the object we are querying </param>
        /// <param name="propertyName"> name of property we are querying </param>
        /// <param name="phaseObj">Optional. If proxyObject is phase-dependent, this phase object must also be provided.</param>
        /// <returns> the requested property (for for loop value if full stage construction). If phase object this gets the properties for the CN version used in that phase. </returns>
        internal dynamic GetObjectProperty(PlxProxyObject owner, string propertyName, PlxProxyObject phaseObj = null)
        {
            return GetObjectsProperty(new[] { owner }, propertyName, phaseObj).First();
        }

        /// <summary>
        /// Sets the value of a specific property.
        /// </summary>
        /// <param name="prop"> the property we are setting </param>
        /// <param name="value">The value of the property</param>
        /// <returns>Nothing </returns>
        internal dynamic SetObjectProperty(PlxProxyObject prop, params object[] value)
        {
            // Setting a property to the same proxy object sends nothing to the server and returns
            // null.
            if ((object)prop == value[0])
                return null;
            return CallPlxObjectMethod(prop, "set", value);
        }

        /// <summary>
        /// Calls a method of a list object (PlxProxyListable) for values between start_index and stop_index.
        /// </summary>
        /// <param name="listableObj"> The object we are querying </param>
        /// <param name="methodName"> The method to call </param>
        /// <param name="startIndex"> Optional. If set will set the lower index you will return </param>
        /// <param name="endIndex"> Optional. Must be set is startIndex is set. </param>
        /// <param name="propertyName"> Optional. Propertyname we are getting or setting.</param>
        /// <returns>Server answer </returns>
        internal object CallListableMethod(IPlxProxyListable listableObj, string methodName, int startIndex = -1, int endIndex = -1, string propertyName = "")
        {
            // The indexes are set apart by spaces, so the unset indexes appear as " -1 -1 ".
            var key = listableObj.Guid + methodName + " " + startIndex.ToString() + " " + endIndex.ToString() + " " + propertyName;
            return GetWithCache_(
                key,
                listablesCache_,
                () => CallListableMethodNoCache_(listableObj, methodName, startIndex, endIndex, propertyName));
        }
        #endregion

        /// <summary>
        /// Gets the attributes of the server object.
        /// </summary>
        /// <param name="owner">The server object for which the member cache is requested.</param>
        /// <returns>The member cache of the server object.</returns>
        internal MembersCache GetObjectAttributes(PlxProxyObject_Abstract owner)
        {
            // Members are always fetched fresh; this call does not use a server-side cache.
            var connectionAnswer = connection_.RequestMembers(owner.Guid);
            return responseHandler_.HandleMembersResponse(connectionAnswer["queries"][owner.Guid], owner);
        }

        /// <summary>
        /// Used internally when a proxy is created to keep track of it so on session reconnect, when cache is reset, this object cache is also reset.
        /// </summary>
        /// <param name="proxyMat"> The proxy too keep track of. </param>
        internal void AddProxyToReset(PlxProxyObjectMaterial proxyMat)
        {
            proxiesToReset_.Add(proxyMat);
        }

        /// <summary>
        /// Gets a named object (a global for instance). If a named object with requested name is already cached then returns that.
        /// </summary>
        /// <param name="objName"> The object we wish to query </param>
        /// <returns> A proxy object to the server object. </returns>
        internal PlxProxyObject GetNamedObject(string objName)
        {
            return GetWithCache_(objName, globalsCache_, () => GetNamedObjectNoCache_(objName));
        }

        /// <summary>
        /// Calls a server's function with the given arguments.
        /// </summary>
        /// <param name="caller"></param>
        /// <param name="methodName"></param>
        /// <param name="args"> Note that a kwargs dictionary can be passed in the last position if some of the parameters are optional </param>
        /// <returns> The return value of the server function </returns>
        internal object CallPlxObjectMethod(PlxProxyObject_Abstract caller, string methodName, object[] args)
        {
            // A method call may change server state, so the caches are cleared before the command
            // is built.
            ResetCaches_();
            var command = inputProcessor_.CreateMethodCallCmd(caller, methodName, args);
            return CallAndHandleCommand_(command);
        }

        /// <summary>
        /// Sends a command to the server to perform some selection operation on the given objects (e.g. selecting some soil layers
        /// as two select the borehole on them)
        /// </summary>
        /// <param name="command">the selection command</param>
        /// <param name="objects">the objects for which the command is called</param>
        /// <returns>the answer of the server if the selection is a continuous one, null otherwise</returns>
        internal List<PlxProxyObject> CallSelectionCommand(string command, params PlxProxyObject[] objects)
        {
            var objectGuids = objects.Select(obj => obj.Guid).ToArray();
            var connectionAnswer = connection_.RequestSelection(command, objectGuids);
            // The result is null when the handler returns something other than a list of proxies.
            return responseHandler_.HandleSelectionResponse(connectionAnswer) as List<PlxProxyObject>;
        }

        #region Command handling

        /// <summary>
        /// Sends a list of commands to be parsed server-side. Does not fully handle the answers (e.g. Graph command will return an object with no x and y positions).
        /// </summary>
        /// <param name="cmds"> The commands to send to the server. </param>
        /// <returns> a list of server answers (converted to feedback). </returns>
        public List<dynamic> CallAndHandleCommands(params string[] cmds)
        {
            var answers = CallCommands_(cmds);
            var results = new List<dynamic>();
            // Each answer gives one entry in the result, in the same order as the commands.
            foreach (var ans in answers)
            {
                var feedback = ans["feedback"];
                results.Add(responseHandler_.HandleCommandResponse(feedback));
            }
            return results;
        }

        /// <summary>
        /// Gets the name of a server object with given GUID.
        /// </summary>
        /// <param name="guid"></param>
        /// <returns></returns>
        public string GetNameByGuid(string guid)
        {
            // Passes an empty phase guid and reads the "Name" property straight from the raw
            // reply, without the value cache.
            var answers = connection_.RequestPropertyValues(new[] { guid }, "Name", "");
            return answers["queries"][0][guid]["properties"]["Name"].ToString();
        }
        #endregion

        #region logging

        /// <summary>
        /// Enables logging for outgoing and incoming commands to a file.
        /// </summary>
        /// <param name="logFileInfo">The name of the file the log should be saved to.</param>
        /// <param name="overwrite">If the log file already exists, this flag shows whether to append or overwrite the file.</param>
        public void EnableLogging(string logFileInfo = null, bool overwrite = true)
        { connection_.EnableLogging(logFileInfo, overwrite); }

        /// <summary>
        /// The logging of the commands to a file is stopped.
        /// </summary>
        public void DisableLogging()
        { connection_.DisableLogging(); }
        #endregion

        #region Session commands

        /// <summary>
        /// Reinitializes the environment. Creates a new project.
        /// </summary>
        /// <returns>the result of the operation</returns>
        public string New()
        {
            var result =  connection_.RequestEnvironment("new", "");
            // Caches are cleared only on a non-empty result; an empty reply leaves all caches as
            // they are.
            if (!String.IsNullOrEmpty(result))                      // Reset caches and re-create global proxy
            {                                                                   // (proxy objects must be recreated)
                ResetCaches_();
                proxyFactory_.ClearProxyObjectCache();
            }
            return result;
        }

        /// <summary>
        /// Utility command to recovery from severe script crashes. It tries to create a Prinotec 2D environment by doing the folowing sequence:
        ///     * Closing the current project.
        ///     * Starting new input mode for prinotec 2d.
        /// </summary>
        /// <returns>the result of the operation</returns>
        public string Recover()
        {
            var result = connection_.RequestEnvironment("recover", "");
            if (!String.IsNullOrEmpty(result))                          // Reset caches and re-create global proxy 
            {                                                                       // (proxy objects must be recreated)
                ResetCaches_();
                proxyFactory_.ClearProxyObjectCache();
            }
            return result;
        }

        /// <summary>
        /// Opens the Project. 
        /// 
        /// If the specified file is an archive, Prinotec starts the steering the archive. The output of the python script is shown in the Command Line Window.
        /// If the specified file is also a valid filename, the file will be processed and executed immediately.
        /// </summary>
        /// <param name="fileName">The name of the PRINOTEC Project or Archive File.</param>
        /// <returns>the result of the operation</returns>
        /// 
        public string Open(string fileName)
        {
            var result = connection_.RequestEnvironment("open", fileName);
            if (!String.IsNullOrEmpty(result))                    // Reset caches and re-create global proxy (if file opened successfully)
            {                                                                // (proxy objects must be recreated)
                ResetCaches_();
                proxyFactory_.ClearProxyObjectCache();
            }
            return result;
        }

        /// <summary>
        /// Closes project. Call after New or Open command.
        /// </summary>
        /// <returns>the result of the operation</returns>
        public string Close()
        {
            var result = connection_.RequestEnvironment("close", "");
            if (!String.IsNullOrEmpty(result))                   // Reset caches and re-create global proxy         
            {                                                               // (proxy objects must be recreated)
                ResetCaches_();
                proxyFactory_.ClearProxyObjectCache();
            }
            return result;
        }
        #endregion

        #region Parser/tokenizer methods

        /// <summary>
        /// This tokenizer command will read-in an input string and classifies the elements to create a data structure that can be used in subsequent operations. To read from a file the read command can be used.
        /// </summary>
        /// <param name="command">the command to tokenize</param>
        /// <returns>a collection of values returned by the tokenizer</returns>
        public object Tokenize(string command)
        {
            var answers = connection_.RequestTokenizer(command);
            // Only the last entry of the tokenizer reply is used.
            return new TokenizerResultHandler(answers["tokenize"].Last);
        }
        #endregion

        #region Exceptions

        /// <summary>
        /// This method retrieves the error from the last command executed by the server.<br />
        /// In case the command was successful, an empty string is returned.
        /// Also, clears the server error queue.
        /// </summary>
        /// <param name="clear">Whether the server should clear the error queue. Has no effect if the server session is not in C++.</param>
        /// <returns>the last error message</returns>
        public string GetError(bool clear = true)
        {
            // With clear set to false, the error queue on the server is left as it is.
            return connection_.RequestExceptions(clear);
        }

        #endregion
    }
}
