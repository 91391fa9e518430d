/*
 * Exception whose text comes from resource lookups keyed by an error id. Each constructor stores
 * the id in both errorId and name, then FormatArgs swaps name for the localized message and fills
 * detailedMessage from an id+"Detailed" resource, formatting both with the arguments. Static
 * helpers render any exception, its inner chain and, optionally, file-aware stack frames as text.
 * Serialization keeps the resolved message, the id, the detailed message and the severity, but not
 * the arguments.
 */
using System;
using System.Text;
using System.Globalization;
using System.Reflection;
using System.Runtime.Serialization;
using System.Collections.Specialized;
using System.Security;
using System.Security.Permissions;

using Lookup;
using Localization;
using LicenseAttributes;
using System.Diagnostics;

namespace DeployLX.Licensing.v5
{
    [Serializable]
	internal class SecureLicenseException : Exception, ISerializable 
	{
		private string detailedMessage;
		/// <summary>
		/// Starts out equal to errorId. FormatArgs treats that equality as "not yet resolved" and
		/// replaces name with the looked-up text.
		/// </summary>
		private string name;
		private string errorId;
		private object[] arguments;
		private ErrorSeverity severity = ErrorSeverity.Normal;

		/// <summary>
		/// Shared lookup used for this library's own types and as the final fallback for others.
		/// </summary>
		private static readonly ResourceLookup resources 
			= new ResourceLookup("DeployLX.Licensing.v5");
		/// <summary>
		/// Receives one ArgN entry per argument each time FormatArgs runs.
		/// </summary>
		private NameValueCollection args = new NameValueCollection();
		/// <summary>
		/// Printed by ToString after a separator line when it is not empty.
		/// </summary>
		private ValidationRecordCollection records = new ValidationRecordCollection();

		/// <summary>
		/// Leaves name null, so Message returns null.
		/// </summary>
		public SecureLicenseException() : base() {}

		public SecureLicenseException(string errorId, Exception exception, ErrorSeverity severity, object[] arguments) 
			: base(null, exception) 
		{
			this.name = errorId;
			this.errorId = errorId;
			this.arguments = arguments;
			this.severity = severity;
			
			// Resolves the text right away, so Message is readable as soon as the exception
			// exists.
			this.FormatArgs();
		}

		public SecureLicenseException(string errorId, Exception exception, object[] arguments)
			: this(errorId, exception, ErrorSeverity.Normal, arguments) 
		{
		}

		public SecureLicenseException(string errorId, Exception exception)
			: this(errorId, exception, ErrorSeverity.Normal, new object[] {}) 
		{
		}

		public SecureLicenseException(string errorId, object[] arguments) 
			: this(errorId, null, ErrorSeverity.Normal, arguments)
		{
		}

		public SecureLicenseException(string errorId)
			: this(errorId, null, ErrorSeverity.Normal, new object[] {}) 
		{
		}

		/// <summary>
		/// Arguments are not stored, so they stay null after deserialization.
		/// </summary>
		protected SecureLicenseException(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			if (info != null) 
			{
				this.name = info.GetString("message");
				this.errorId = info.GetString("errorId");
				this.detailedMessage = info.GetString("detailedMessage");
				this.severity = (ErrorSeverity)info.GetValue("severity", typeof(ErrorSeverity));
			}
		}

		[SecurityCritical]
		[SecurityPermission(SecurityAction.LinkDemand, SerializationFormatter=true)]
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// With null info, it returns before even base.GetObjectData runs.
			if (info == null) return;
			
			// Resolves the text first, so the formatted message is what gets written.
			this.FormatArgs();

			base.GetObjectData(info, context);
			info.AddValue("message", this.name);
			info.AddValue("errorId", this.errorId);
			info.AddValue("detailedMessage", this.detailedMessage);
			info.AddValue("severity", this.severity);
		}

		/// <summary>
		/// The base was given a null message, so the resolved name is returned instead.
		/// </summary>
		public override string Message 
		{
			get
			{
				return this.name;
			}
		}

		public string ErrorId 
		{
			get { return this.errorId; }
		}

		public ErrorSeverity Severity { get { return this.severity; } }

		public string DetailedMessage
		{
			get { return this.detailedMessage; }
		}

		public void SetDetailedMessage(string value)
		{
			this.detailedMessage = value;
		}

		/// <summary>
		/// The detailed text is looked up only while detailedMessage is null, and counts only if it
		/// is non-empty and differs from its key; a result equal to the key is treated as not
		/// found. Example: id "E_LicenseReadOnly" looks up "E_LicenseReadOnlyDetailed". The main
		/// message is resolved only while name still equals errorId, first from GetResources and
		/// then from the shared lookup.
		/// </summary>
		private void FormatArgs() 
		{
			string error = null;
			ResourceLookup res = this.GetResources();
			
			if (this.detailedMessage == null) 
			{
				string detailedName = this.errorId + "Detailed";
				error = res.GetString(detailedName, true, this.arguments);
				if (error != null && error.Length != 0 && error != detailedName) this.detailedMessage = error;
				else this.detailedMessage = null;
			}
				
			if (this.name == this.errorId) 
			{
				error = res.GetString(this.errorId, true, this.arguments);
				if (error != null && error.Length >= 0 && error != this.errorId) this.name = error;
				else 
				{
					error = resources.GetString(this.errorId, true, this.arguments);
					if (error != null && error.Length >= 0) this.name = error;
				}
			}

			if (this.arguments != null) 
			{	
				for (int i = 0; i < this.arguments.Length; i++) 
				{
					this.args.Add("Arg" + i, this.arguments[i] == null ? null : this.arguments[i].ToString());
				}
			}
		}

		
		
		/// <summary>
		/// Types in SecureLicense's assembly use the shared lookup. Otherwise resources are sought
		/// under the assembly's simple name, then under that name with its last dotted segment
		/// removed; for A.B.C the second try is A.B. If neither matches, the shared lookup is used.
		/// </summary>
		private ResourceLookup GetResources() 
		{
			if (this.GetType().Assembly == typeof(SecureLicense).Assembly)
				return resources; 

			Assembly assembly = this.GetType().Assembly;
			string assemblyName = assembly.GetName().Name;

			ResourceLookup res = this.FindResources(assembly, assemblyName);
			if (res != null) return res;

			res = assemblyName.LastIndexOf('.') < 0 ? null : this.FindResources(assembly, assemblyName.Substring(0, assemblyName.LastIndexOf('.')));
			return res ?? resources;
		}

		/// <summary>
		/// Matches any manifest resource ending in the base name or in base name + ".resources",
		/// and returns a lookup built on the base name, not on the manifest name.
		/// </summary>
		private ResourceLookup FindResources(Assembly assembly, string baseName) 
		{
			string resourcesName = baseName + ".resources";
			foreach (string manifestName in assembly.GetManifestResourceNames()) 
			{
				if (manifestName.EndsWith(baseName) || manifestName.EndsWith(resourcesName)) 
				{
					return new ResourceLookup(baseName);
				}
			}

			return null;
		}

		public override string ToString() 
		{
			// Refreshes the resolved text before formatting, then adds validation records after a
			// "----" line when there are any.
			this.FormatArgs();
			string message = FormatException(this);

			if (this.records.Count > 0) 
			{
				return String.Format("{0}\r\n----\r\n{1}", message, this.records.ToString());
			}

			return message;
		}

		public static string FormatException(Exception exception)
		{
			return FormatExceptionDetails(exception, false);
		}

		/// <summary>
		/// Layout: "TypeName: message", then for this class a tab-indented detailed message, then
		/// the inner exception after " ---&gt; " closed by "--- EOE ---", then the stack trace.
		/// Inner exceptions are rendered through FormatException, so they never include file info.
		/// </summary>
		public static string FormatExceptionDetails(Exception exception, bool includeFileInfo)
		{
			if (exception == null) 
			{
				return String.Empty;
			}
			
			StringBuilder builder = new StringBuilder();
			String name = exception.GetType().Name;

            if (exception.Message != null && exception.Message.Length > 0)
            {
                builder.AppendFormat(CultureInfo.InvariantCulture, "{0}: {1}", name, exception.Message);
            }
            else
            {
                builder.Append(name);
            }

            SecureLicenseException se = exception as SecureLicenseException;
			if (se != null && se.DetailedMessage != null) 
			{
				builder.Append(Environment.NewLine);
				builder.Append('\t');
				builder.Append(se.DetailedMessage);
			}
					
			if (exception.InnerException != null)  
			{
				builder.Append(" ---> ");				
				builder.Append(FormatException(exception.InnerException));
				builder.Append(Environment.NewLine);
				builder.Append("   --- EOE ---");
				builder.Append(Environment.NewLine);
			}

			if (exception.StackTrace != null) 
			{
				builder.Append(Environment.NewLine);
				builder.Append(FormatStackTrace(exception, includeFileInfo));
			}

			return builder.ToString();
		}
		
		public static string FormatStackTrace(Exception exception, bool includeFileInfo) 
		{
			if (exception == null) return String.Empty;
			// Without file info it returns the runtime's stack-trace string unchanged; with it, a
			// StackTrace is built that captures file data.
			if (!includeFileInfo) return exception.StackTrace;
			return FormatStackFrames(new StackTrace(exception, true), exception.Message);
		}

		/// <summary>
		/// Each frame becomes a four-space-indented line. A "file(line,column): message " prefix
		/// appears when an IL offset and a file name are known, followed by
		/// Namespace.Type.Method(ParamType name, ...). The column is reduced by one. Lines are
		/// separated by newlines, with none after the last.
		/// </summary>
		internal static string FormatStackFrames(StackTrace stackTrace, string message)
		{
			String fileInfoString = "{0}({1},{2}): {3} ";

			string newLineString = Environment.NewLine;

			StringBuilder sb = new StringBuilder(255);
			for(Int32 iCount = 0; iCount < stackTrace.FrameCount; iCount++) 
			{
				StackFrame sf = stackTrace.GetFrame(iCount);

				sb.Append("    ");
                                               
				if (sf.GetILOffset() != -1) 
				{    
                    string fileName = null; 
					// Reading the file name can be denied; a SecurityException only drops the file
					// prefix for that frame.
					try 
					{ 
						fileName = sf.GetFileName(); 
					}
					catch (SecurityException)
					{}

					if(fileName != null) 
					{ 
                        sb.AppendFormat(CultureInfo.InvariantCulture, fileInfoString, fileName, sf.GetFileLineNumber(), sf.GetFileColumnNumber() - 1, message);
					}
				}
                 
				MethodBase method = sf.GetMethod();
				Type methodClass = method.DeclaringType;
                    
				if (methodClass != null) 
				{    
					String nameSpace = methodClass.Namespace;

					if (nameSpace != null)
					{
						sb.Append(nameSpace);
						if (sb != null) sb.Append(".");
					}

					sb.Append(methodClass.Name);
					sb.Append(".");
				}

				sb.Append(method.Name);
                 
				sb.Append("(");

				ParameterInfo[] parameters = method.GetParameters();
				for(int i = 0; i < parameters.Length; i++) 
				{
					// Placeholder used when a parameter's type cannot be read.
					String typeName = "<UnknownType>";
					if (parameters[i].ParameterType != null)
					{
						typeName = parameters[i].ParameterType.Name;
					}
					sb.Append((i != 0 ? ", " : "") + typeName + " " + parameters[i].Name);
				}
				sb.Append(")");

				if (iCount != stackTrace.FrameCount - 1) sb.Append(newLineString);
			}

			return sb.ToString();
		}
	}
}
