/*
 * Sends App Center analytics events, first clamping the event name to 256 characters and each
 * property key and value to 125. Both public overloads route into one private method, which also
 * edits the caller's dictionary in place before tracking.
 */
using Microsoft.AppCenter.Analytics;
using System.Collections.Generic;

namespace SplashScreen
{
    public static class AppCenterLogging
    {
        public static void AddAppCenterLogEntry(string eventName, string bucketName)
        {
            // The bucket name becomes the tracked event name, and the event name travels as the
            // single "EventName" property.
            SendAppCenterApplicationLog(bucketName, new Dictionary<string, string>() { { "EventName", eventName } });
        }
        public static void AddAppCenterLogEntry(string eventName, Dictionary<string, string> eventProperties)
        {
            SendAppCenterApplicationLog(eventName, eventProperties);
        }
        private static void SendAppCenterApplicationLog(string eventName, Dictionary<string, string> eventProperties)
        {
            // A null or blank name means no event is sent at all.
            if (string.IsNullOrWhiteSpace(eventName))
            {
                return;
            }

            //the maximum length of the event name is 256.
            string name = eventName;
            if (name.Length > 256)
            {
                name = eventName.Substring(0, 256);
            }

            //The maximum length of an event property key is 125 characters. 
            //The maximum length of an event property value is 125 characters.
            Dictionary<string, string> properties = eventProperties;
            if (properties == null)
            {
                properties = new Dictionary<string, string>();
            }
            else
            {
                // Iterates a copy of the keys so that entries can be removed and re-added without
                // breaking enumeration.
                foreach (string key in new List<string>(properties.Keys))
                {
                    if (string.IsNullOrWhiteSpace(key))
                    {
                        properties.Remove(key);
                    }
                    else
                    {
                        if (properties[key] == null)
                        {
                            properties[key] = "";
                        }
                        else if (properties[key].Length > 125)
                        {
                            properties[key] = properties[key].Substring(0, 125);
                        }
                        // The value is already clamped, so a 300-character key with a
                        // 200-character value ends up as 125 and 125.
                        if (key.Length > 125)
                        {
                            string value = properties[key];
                            string trimmedKey = key.Substring(0, 125);
                            properties.Remove(key);
                            properties.Add(trimmedKey, value);
                        }
                    }
                }
            }

            Analytics.TrackEvent(name, properties);
        }
    }
}
