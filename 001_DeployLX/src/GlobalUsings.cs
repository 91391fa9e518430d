// M6: files importing both System.ComponentModel and LicenseAttributes mean the licensing session.
global using LicenseContext = LicenseAttributes.LicenseContext;
