using Localization;

namespace DeployLX.Licensing.v5
{
	internal static class TemplateEngine
	{
		/// <summary>
		/// The template (a message key, or the text itself) with each {name} replaced by the value at
		/// the same place.
		/// </summary>
		public static string FillTemplate(string template, string[] names, string[] values)
		{
			string text = Localizer.GetResString(template);
			for (int i = 0; i < names.Length; i++) text = text.Replace("{" + names[i] + "}", values[i]);
			return text;
		}
	}
}
