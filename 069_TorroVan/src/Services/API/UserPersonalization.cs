/*
 * Exposes the UserPersonalization remote service as static methods that store and read boolean,
 * integer and string values under an MUserPersonalizationKey. Each value can be stored either
 * without a user or for a user given by an MCode. Each method packs its arguments into three
 * parallel arrays of wire names, declared types and message values and hands them to the supplied
 * Connection. Writes go through CallNone with true as the first argument, and reads go through
 * CallSingle with false. The class keeps no state between calls.
 */
using System;
using TorroVan.LowLevel;
using TorroVan.Messages;
namespace TorroVan.Services.API
{
	public class UserPersonalization
	{
		/// <summary>
		/// The private constructor leaves the class usable only through its static methods.
		/// </summary>
		private UserPersonalization()
		{
		}
		public static void PutBoolean(MUserPersonalizationKey key, MBool value, Connection connection)
		{
			// The name, type and value arrays are matched by position, so a new parameter must be
			// added at the same index in all three. The strings "key" and "value" are the names
			// sent with the call.
			connection.CallNone(true, "UserPersonalization", "putBoolean", new string[]{"key", "value"}, new Type[]{typeof(MUserPersonalizationKey), typeof(MBool)}, new IMessage[]{key, value});
		}
		public static MBool GetBoolean(MUserPersonalizationKey key, Connection connection)
		{
			// The result is created before the call and passed into CallSingle, and that same
			// instance is returned afterwards, so the caller sees whatever the call leaves in it.
			MBool result = new MBool();
			connection.CallSingle<MBool>(false, "UserPersonalization", "getBoolean", new string[]{"key"}, new Type[]{typeof(MUserPersonalizationKey)}, new IMessage[]{key}, result);
			return result;
		}
		public static void PutBooleanForUser(MCode user, MUserPersonalizationKey key, MBool value, Connection connection)
		{
			// The user code goes first in all three arrays, ahead of key and value, matching the
			// order of the method's own parameters.
			connection.CallNone(true, "UserPersonalization", "putBooleanForUser", new string[]{"user", "key", "value"}, new Type[]{typeof(MCode), typeof(MUserPersonalizationKey), typeof(MBool)}, new IMessage[]{user, key, value});
		}
		public static MBool GetBooleanForUser(MCode user, MUserPersonalizationKey key, Connection connection)
		{
			MBool result = new MBool();
			connection.CallSingle<MBool>(false, "UserPersonalization", "getBooleanForUser", new string[]{"user", "key"}, new Type[]{typeof(MCode), typeof(MUserPersonalizationKey)}, new IMessage[]{user, key}, result);
			return result;
		}
		public static void PutInteger(MUserPersonalizationKey key, MInteger value, Connection connection)
		{
			// The integer and string methods below repeat the boolean pattern. They differ only in
			// the message type and the remote method name, such as "putInteger".
			connection.CallNone(true, "UserPersonalization", "putInteger", new string[]{"key", "value"}, new Type[]{typeof(MUserPersonalizationKey), typeof(MInteger)}, new IMessage[]{key, value});
		}
		public static MInteger GetInteger(MUserPersonalizationKey key, Connection connection)
		{
			MInteger result = new MInteger();
			connection.CallSingle<MInteger>(false, "UserPersonalization", "getInteger", new string[]{"key"}, new Type[]{typeof(MUserPersonalizationKey)}, new IMessage[]{key}, result);
			return result;
		}
		public static void PutIntegerForUser(MCode user, MUserPersonalizationKey key, MInteger value, Connection connection)
		{
			connection.CallNone(true, "UserPersonalization", "putIntegerForUser", new string[]{"user", "key", "value"}, new Type[]{typeof(MCode), typeof(MUserPersonalizationKey), typeof(MInteger)}, new IMessage[]{user, key, value});
		}
		public static MInteger GetIntegerForUser(MCode user, MUserPersonalizationKey key, Connection connection)
		{
			MInteger result = new MInteger();
			connection.CallSingle<MInteger>(false, "UserPersonalization", "getIntegerForUser", new string[]{"user", "key"}, new Type[]{typeof(MCode), typeof(MUserPersonalizationKey)}, new IMessage[]{user, key}, result);
			return result;
		}
		public static void PutString(MUserPersonalizationKey key, MString value, Connection connection)
		{
			connection.CallNone(true, "UserPersonalization", "putString", new string[]{"key", "value"}, new Type[]{typeof(MUserPersonalizationKey), typeof(MString)}, new IMessage[]{key, value});
		}
		public static MString GetString(MUserPersonalizationKey key, Connection connection)
		{
			MString result = new MString();
			connection.CallSingle<MString>(false, "UserPersonalization", "getString", new string[]{"key"}, new Type[]{typeof(MUserPersonalizationKey)}, new IMessage[]{key}, result);
			return result;
		}
		public static void PutStringForUser(MCode user, MUserPersonalizationKey key, MString value, Connection connection)
		{
			connection.CallNone(true, "UserPersonalization", "putStringForUser", new string[]{"user", "key", "value"}, new Type[]{typeof(MCode), typeof(MUserPersonalizationKey), typeof(MString)}, new IMessage[]{user, key, value});
		}
		public static MString GetStringForUser(MCode user, MUserPersonalizationKey key, Connection connection)
		{
			MString result = new MString();
			connection.CallSingle<MString>(false, "UserPersonalization", "getStringForUser", new string[]{"user", "key"}, new Type[]{typeof(MCode), typeof(MUserPersonalizationKey)}, new IMessage[]{user, key}, result);
			return result;
		}
	}
}
