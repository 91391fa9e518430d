using System;
using System.Collections;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Net.NetworkInformation;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using LicenseAttributes;

namespace DeployLX.Licensing.v5
{
	internal static class Toolbox
	{
		/// <summary>
		/// A whole number written in licence XML, which is culture-invariant.
		/// </summary>
		public static int ParseInt(string value)
		{
			return int.Parse(value, NumberStyles.Integer, CultureInfo.InvariantCulture);
		}

		public static int ToInt32(string value) { return ParseInt(value); }

		public static int smethod_33(string value) { return ParseInt(value); }

		/// <summary>
		/// A date written in licence XML (XML schema form, culture-invariant).
		/// </summary>
		public static DateTime ParseDate(string value)
		{
			return XmlConvert.ToDateTime(value, XmlDateTimeSerializationMode.RoundtripKind);
		}

		public static string FormatDate(DateTime date)
		{
			return XmlConvert.ToString(date, XmlDateTimeSerializationMode.RoundtripKind);
		}

		/// <summary>
		/// The address text with each {Name} replaced by that variable of source, escaped for a web
		/// address: a LicenseContext's variables, or those of LicenseContext.CreateVariableSource. A
		/// name source lacks stays as it is.
		/// </summary>
		public static Uri ExpandVariables(string text, object source)
		{
			LicenseContext context = source as LicenseContext;
			IDictionary variables = context != null ? (IDictionary)LicenseContext.CreateVariableSource(null, context) : (IDictionary)source;
			string expanded = Regex.Replace(text, @"\{(\w+)\}", match => variables[match.Groups[1].Value] == null ? match.Value : Uri.EscapeDataString(variables[match.Groups[1].Value].ToString()));
			return new Uri(expanded, UriKind.RelativeOrAbsolute);
		}

		/// <summary>
		/// A network connection is up.
		/// </summary>
		public static bool IsNetworkAvailable(object proxy)
		{
			return NetworkInterface.GetIsNetworkAvailable();
		}

		/// <summary>
		/// The image named resource: a resource of the licensed type's assembly, or else an image
		/// file, a relative path taken from that assembly's folder; null when there is neither.
		/// </summary>
		public static Image GetExternalImage(string resource, LicenseContext context)
		{
			if (resource == null) return null;
			Assembly assembly = context.ProductType.Assembly;
			using (Stream stream = assembly.GetManifestResourceStream(resource))
			{
				if (stream != null) return new Bitmap(stream);
			}
			string path = Path.Combine(Path.GetDirectoryName(assembly.Location), resource);
			if (!File.Exists(path)) return null;
			using (Image image = Image.FromFile(path))
			{
				return new Bitmap(image);
			}
		}

		/// <summary>
		/// The items of a comma-separated list in licence XML; none for null.
		/// </summary>
		public static App.Collections.StringCollection ParseList(string value)
		{
			App.Collections.StringCollection list = new App.Collections.StringCollection();
			if (value != null) foreach (string item in value.Split(',')) list.Add(item.Trim());
			return list;
		}

		/// <summary>
		/// The address url names: absolute as it is, relative from the vendor's website; null for
		/// null.
		/// </summary>
		public static Uri ResolveUrl(string url, LicenseContext context)
		{
			if (url == null) return null;
			Uri uri = new Uri(url, UriKind.RelativeOrAbsolute);
			return uri.IsAbsoluteUri || context.Settings.Website == null ? uri : new Uri(new Uri(context.Settings.Website), uri);
		}

		public static Uri CreateWebProcess(string url, LicenseContext context) { return ResolveUrl(url, context); }

		/// <summary>
		/// What the control shows, as a bitmap; null when it cannot be drawn.
		/// </summary>
		public static Bitmap CaptureControl(Control control)
		{
			if (control.Width <= 0 || control.Height <= 0) return null;
			Bitmap bitmap = new Bitmap(control.Width, control.Height);
			try
			{
				control.DrawToBitmap(bitmap, new Rectangle(Point.Empty, control.Size));
				return bitmap;
			}
			catch (Exception)
			{
				bitmap.Dispose();
				return null;
			}
		}

		/// <summary>
		/// True where form effects cannot run: in a remote session, or on Mono, whose controls lack
		/// the state the effects set.
		/// </summary>
		public static bool FormEffectsUnsupported()
		{
			return SystemInformation.TerminalServerSession || Type.GetType("Mono.Runtime") != null;
		}

		/// <summary>
		/// Runs the current thread at priority until the result is disposed.
		/// </summary>
		public static IDisposable WithThreadPriority(ThreadPriority priority)
		{
			return new PriorityScope(priority);
		}

		/// <summary>
		/// The support text of a session, as F8 copies it: the header, the record, the traces, then
		/// the details of the licensed type.
		/// </summary>
		public static string GetSupportText(string header, object record, LicenseContext context)
		{
			return header + record + Environment.NewLine + context.Diagnostics + GetProviderReturnInfo(null, null, context);
		}

		private sealed class PriorityScope : IDisposable
		{
			private readonly ThreadPriority before = Thread.CurrentThread.Priority;

			public PriorityScope(ThreadPriority priority)
			{
				Thread.CurrentThread.Priority = priority;
			}

			public void Dispose()
			{
				Thread.CurrentThread.Priority = this.before;
			}
		}

		/// <summary>
		/// The enum value in the given enum format ("G", "D", "X" or "F"); null means "G", the names of
		/// the set flags.
		/// </summary>
		public static string FormatEnumValue(Enum value, object format)
		{
			return value.ToString(format as string);
		}

		/// <summary>
		/// The details of a refused validation for its report: the licence and limit when given, the
		/// licensed type, where it was loaded from and how it is used; then the loaded assemblies and
		/// the system when the product's LicenseInfo asks for them.
		/// </summary>
		public static string GetProviderReturnInfo(object license, object limit, LicenseContext context)
		{
			StringBuilder text = new StringBuilder(Environment.NewLine);
			if (license != null) text.AppendLine("License: " + license);
			if (limit != null) text.AppendLine("Limit: " + limit);
			if (context.ProductType != null) text.AppendLine("Type: " + context.ProductType.AssemblyQualifiedName).AppendLine("Location: " + context.ProductType.Assembly.Location);
			text.AppendLine("Usage: " + context.UsageMode);
			if (context.Settings.IncludeAssemblies)
			{
				foreach (Assembly assembly in AppDomain.CurrentDomain.GetAssemblies()) text.AppendLine("Assembly: " + assembly.FullName);
			}
			if (context.Settings.IncludeSystemInfo) text.AppendFormat("System: {0}, CLR {1}, {2}-bit process{3}", Environment.OSVersion, Environment.Version, IntPtr.Size * 8, Environment.NewLine);
			return text.ToString();
		}
	}
}
