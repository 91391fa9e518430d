// Files importing both System.ComponentModel and LicenseAttributes mean the licensing session.
global using LicenseContext = LicenseAttributes.LicenseContext;
// BetaLimit names the wizard page base by its other name.
global using LicensePanel = App.Collections.Control3;
