/*
 * Wraps the native client handle m_pClient in one managed method per request. Each method creates
 * its Output_* object, passes that object's fields as out arguments to the matching NativeMethods
 * call, and stores the native return code as Result through NativeConversion.ToResultCode. Native
 * strings arrive as std.basic_string pointers and are converted with
 * NativeConversion.ToManagedString. String lists arrive as a pointer plus a count and are
 * converted with ToManagedStrings. The conversions run whatever Result says, so they read whatever
 * the native call wrote. A client is constructed first, and Connect is called before the requests.
 */
namespace ObsaTra
{
    /// <summary>
    /// Requests to the Nexus application. Every request returns its Output_* object, whose arrays
    /// are never null, also when Result is an error.
    /// </summary>
    public unsafe partial class ValnebexNexusClient
    {
        /// <summary>
        /// Creates the native client without connecting; IsConnected() is false until Connect.
        /// </summary>
        public ValnebexNexusClient()
        {
            // Every request passes this handle. The finalizer hands cleanup to Dispose.
            m_pClient = NativeMethods.CreateClient();
            // Starts as an empty array, so the list is never null before RetrieveCommandList fills
            // it.
            m_CommandList = new string[0];
        }

        ~ValnebexNexusClient()
        {
            // The false argument follows the usual dispose pattern for a call made from a
            // finalizer.
            Dispose(false);
        }

        public bool Connect(string host)
        {
            // Returns the native success flag directly, without an Output_* wrapper.
            return NativeMethods.Connect(m_pClient, host);
        }

        /// <summary>
        /// Reads count consecutive native strings starting at items. A count of 0 gives an empty
        /// array. The caller must make sure items really covers count elements.
        /// </summary>
        private static string[] ToManagedStrings(std.basic_string* items, int count)
        {
            string[] texts = new string[count];
            for (int i = 0; i < count; i++)
            {
                // Pointer arithmetic advances by whole std.basic_string elements, not bytes.
                texts[i] = NativeConversion.ToManagedString(items + i);
            }
            return texts;
        }

        private void RetrieveCommandList()
        {
            std.basic_string* names;
            int count;
            NativeMethods.GetCommandList(m_pClient, out names, out count);
            // Replaces the whole list on each call. The native return value is not checked.
            m_CommandList = ToManagedStrings(names, count);
        }

        public Output_GetTrialRange GetTrialRange()
        {
            Output_GetTrialRange o = new Output_GetTrialRange();
            // StartFrame and EndFrame are written straight into o by the native call.
            o.Result = NativeConversion.ToResultCode(NativeMethods.GetTrialRange(m_pClient, out o.StartFrame, out o.EndFrame));
            return o;
        }

        public Output_GetTrialRegionOfInterest GetTrialRegionOfInterest()
        {
            Output_GetTrialRegionOfInterest o = new Output_GetTrialRegionOfInterest();
            o.Result = NativeConversion.ToResultCode(NativeMethods.GetTrialRegionOfInterest(m_pClient, out o.StartFrame, out o.EndFrame));
            return o;
        }

        public Output_GetTrialName GetTrialName()
        {
            Output_GetTrialName o = new Output_GetTrialName();
            std.basic_string* path, name;
            o.Result = NativeConversion.ToResultCode(NativeMethods.GetTrialName(m_pClient, out path, out name));
            // Path and name are converted even when Result reports an error.
            o.Path = NativeConversion.ToManagedString(path);
            o.Name = NativeConversion.ToManagedString(name);
            return o;
        }

        public Output_GetDeviceIDs GetDeviceIDs()
        {
            Output_GetDeviceIDs o = new Output_GetDeviceIDs();
            o.Result = NativeConversion.ToResultCode(NativeMethods.GetDeviceIDs(m_pClient, out o.IDs));
            return o;
        }

        public Output_GetDeviceDetails GetDeviceDetails(uint deviceID)
        {
            Output_GetDeviceDetails o = new Output_GetDeviceDetails();
            std.basic_string* name, type;
            // Rate and DeviceOutputIDs are filled directly by the native call. Only name and type
            // need conversion.
            o.Result = NativeConversion.ToResultCode(NativeMethods.GetDeviceDetails(m_pClient, deviceID, out name, out type, out o.Rate, out o.DeviceOutputIDs));
            o.Name = NativeConversion.ToManagedString(name);
            o.Type = NativeConversion.ToManagedString(type);
            return o;
        }

        public Output_GetDeviceOutputDetails GetDeviceOutputDetails(uint deviceID, uint deviceOutputID)
        {
            Output_GetDeviceOutputDetails o = new Output_GetDeviceOutputDetails();
            std.basic_string* name, type, unit, channelNames;
            o.Result = NativeConversion.ToResultCode(NativeMethods.GetDeviceOutputDetails(m_pClient, deviceID, deviceOutputID,
                out name, out type, out unit, out o.Ready, out o.ChannelIDs, out channelNames));
            o.Name = NativeConversion.ToManagedString(name);
            o.Type = NativeConversion.ToManagedString(type);
            o.UnitName = NativeConversion.ToManagedString(unit);
            // The channel-name count comes from ChannelIDs.Length, so ChannelNames[i] belongs to
            // ChannelIDs[i].
            o.ChannelNames = ToManagedStrings(channelNames, o.ChannelIDs.Length);
            return o;
        }

        public Output_GetDeviceChannel GetDeviceChannel(uint deviceID, uint deviceOutputID, uint channelID)
        {
            Output_GetDeviceChannel o = new Output_GetDeviceChannel();
            o.Result = NativeConversion.ToResultCode(NativeMethods.GetDeviceChannel(m_pClient, deviceID, deviceOutputID, channelID, out o.Data, out o.Ready, out o.Rate));
            return o;
        }

        public Output_GetSubjectNames GetSubjectNames()
        {
            Output_GetSubjectNames o = new Output_GetSubjectNames();
            std.basic_string* names, models;
            int count;
            o.Result = NativeConversion.ToResultCode(NativeMethods.GetSubjectNames(m_pClient, out names, out models, out o.Active, out count));
            // Names and Models use the same count, so index i refers to the same subject in both
            // arrays.
            o.Names = ToManagedStrings(names, count);
            o.Models = ToManagedStrings(models, count);
            return o;
        }

        public Output_GetEvents GetEvents(string subjectName, string context, string eventName)
        {
            Output_GetEvents o = new Output_GetEvents();
            o.Result = NativeConversion.ToResultCode(NativeMethods.GetEvents(m_pClient, subjectName, context, eventName, out o.FrameNumbers, out o.FrameOffsets));
            return o;
        }

        public Output_Result CreateAnEvent(string subjectName, string context, string eventName, uint frame, double offset)
        {
            Output_Result o = new Output_Result();
            // Write requests return a bare Output_Result that carries only the result code.
            o.Result = NativeConversion.ToResultCode(NativeMethods.CreateAnEvent(m_pClient, subjectName, context, eventName, frame, offset));
            return o;
        }

        public Output_GetMarkerNames GetMarkerNames(string subjectName)
        {
            Output_GetMarkerNames o = new Output_GetMarkerNames();
            std.basic_string* names;
            int count;
            o.Result = NativeConversion.ToResultCode(NativeMethods.GetMarkerNames(m_pClient, subjectName, out names, out count));
            o.Names = ToManagedStrings(names, count);
            return o;
        }

        public Output_GetTrajectory GetTrajectory(string subjectName, string markerName)
        {
            Output_GetTrajectory o = new Output_GetTrajectory();
            o.Result = NativeConversion.ToResultCode(NativeMethods.GetTrajectory(m_pClient, subjectName, markerName, out o.X, out o.Y, out o.Z, out o.E));
            return o;
        }

        public Output_GetModelOutputNames GetModelOutputNames(string subjectName)
        {
            Output_GetModelOutputNames o = new Output_GetModelOutputNames();
            std.basic_string* names;
            int count;
            o.Result = NativeConversion.ToResultCode(NativeMethods.GetModelOutputNames(m_pClient, subjectName, out names, out count));
            o.Names = ToManagedStrings(names, count);
            return o;
        }

        public Output_GetModelOutputDetails GetModelOutputDetails(string subjectName, string modelOutputName)
        {
            Output_GetModelOutputDetails o = new Output_GetModelOutputDetails();
            std.basic_string* group, components, quantities;
            int count;
            o.Result = NativeConversion.ToResultCode(NativeMethods.GetModelOutputDetails(m_pClient, subjectName, modelOutputName,
                out group, out components, out quantities, out count));
            o.GroupName = NativeConversion.ToManagedString(group);
            // Components and quantity types share one count, so each component name lines up with
            // its quantity type.
            o.ComponentNames = ToManagedStrings(components, count);
            o.QuantityTypes = ToManagedStrings(quantities, count);
            return o;
        }

        public Output_GetModelOutput GetModelOutput(string subjectName, string modelOutputName)
        {
            Output_GetModelOutput o = new Output_GetModelOutput();
            o.Result = NativeConversion.ToResultCode(NativeMethods.GetModelOutput(m_pClient, subjectName, modelOutputName, out o.Data, out o.E));
            return o;
        }

        public Output_Result CreateModelOutput(string subjectName, string modelOutputName, string groupName, string[] componentNames, string[] quantityTypes)
        {
            Output_Result o = new Output_Result();
            // The name arrays are passed to the native call unchanged.
            o.Result = NativeConversion.ToResultCode(NativeMethods.CreateModelOutput(m_pClient, subjectName, modelOutputName, groupName, componentNames, quantityTypes));
            return o;
        }

        public Output_Result SetModelOutput(string subjectName, string modelOutputName, double[][] data, bool[] e)
        {
            Output_Result o = new Output_Result();
            // The data and e arrays are handed to the native side as they are. This wrapper does
            // not check their lengths.
            o.Result = NativeConversion.ToResultCode(NativeMethods.SetModelOutput(m_pClient, subjectName, modelOutputName, data, e));
            return o;
        }

        public Output_GetAnalysisParam GetAnalysisParam(string subjectName, string paramName)
        {
            Output_GetAnalysisParam o = new Output_GetAnalysisParam();
            // HasValue is filled alongside Value, so a caller can tell a missing value from a
            // stored one.
            o.Result = NativeConversion.ToResultCode(NativeMethods.GetAnalysisParam(m_pClient, subjectName, paramName, out o.Value, out o.HasValue));
            return o;
        }

        public Output_GetAnalysisParamNames GetAnalysisParamNames(string subjectName)
        {
            Output_GetAnalysisParamNames o = new Output_GetAnalysisParamNames();
            std.basic_string* names;
            int count;
            o.Result = NativeConversion.ToResultCode(NativeMethods.GetAnalysisParamNames(m_pClient, subjectName, out names, out count));
            o.Names = ToManagedStrings(names, count);
            return o;
        }

        public Output_GetAnalysisParamDetails GetAnalysisParamDetails(string subjectName, string paramName)
        {
            Output_GetAnalysisParamDetails o = new Output_GetAnalysisParamDetails();
            std.basic_string* unit;
            o.Result = NativeConversion.ToResultCode(NativeMethods.GetAnalysisParamDetails(m_pClient, subjectName, paramName, out o.Value, out unit, out o.HasValue));
            o.Unit = NativeConversion.ToManagedString(unit);
            return o;
        }

        public Output_Result CreateAnalysisParam(string subjectName, string paramName, string unit, float value)
        {
            Output_Result o = new Output_Result();
            // The native call takes value before unit, the reverse of this method's parameter
            // order.
            o.Result = NativeConversion.ToResultCode(NativeMethods.CreateAnalysisParam(m_pClient, subjectName, paramName, value, unit));
            return o;
        }

        public Output_Result SetAnalysisParam(string subjectName, string paramName, float value)
        {
            Output_Result o = new Output_Result();
            o.Result = NativeConversion.ToResultCode(NativeMethods.SetAnalysisParam(m_pClient, subjectName, paramName, value));
            return o;
        }
    }
}
