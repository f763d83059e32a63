/*
 * Checks that ModuleInfo launches suite programs through the engine, reports which programs are
 * installed, and keeps the lookup mode in the registry. Each launch is recorded in the shared
 * SuiteLog.Received list. A program that is not registered raises a COM error.
 */
using System;
using System.Runtime.InteropServices;
using DalleTia.Interfaces;
using LVXHELPERLib;
using Microsoft.Win32;
using SuitePrograms;
using Xunit;

namespace Libraries.Tests
{
	/// <summary>Launching suite programs through the engine, installation checks, lookup mode.</summary>
	public class LauncherTests
	{
		/// <summary>
		/// xUnit creates a new class instance for each test, so each test gets its own ModuleInfo.
		/// </summary>
		readonly ModuleInfo fModuleInfo = new ModuleInfo(new XlateHelperClass());

		[Fact]
		public void LaunchReachesTheRegisteredProgramWithItsCommand()
		{
			// The log is shared, so it is cleared first so that the exact, ordered comparison sees
			// only these two launches.
			SuiteLog.Received.Clear();
			fModuleInfo.LoadTranslationAssistant("Hello.", "English to Japanese", "General");
			fModuleInfo.StyleManagerCommand("English to Japanese", "Business");
			// Each record is the ProgId, 0, then the command's fields. The style manager passes
			// the style before the pair and ends with an empty field.
			Assert.Equal(new[] {
				"K19TranslationAssistant.Application|0|Hello.|English to Japanese|General",
				"K19TranslationStyleManager.Application|0|Business|English to Japanese|" }, SuiteLog.Received);
		}

		[Fact]
		public void UnregisteredProgramFailsAsOnWindows()
		{
			COMException e = Assert.Throws<COMException>(() => fModuleInfo.LoadUniversalAssistant("English to Japanese", "General"));
			// 0x80040154 is the COM "class not registered" HRESULT, the same code Windows raises
			// for an unregistered ProgId.
			Assert.Equal(unchecked((int)0x80040154), e.ErrorCode);
		}

		[Fact]
		public void InstallationChecksFollowTheRegisteredProgIds()
		{
			Assert.True(fModuleInfo.IsInstalledSpeech());
			Assert.True(fModuleInfo.IsInstalledSearchTrans());
			Assert.True(fModuleInfo.IsInstalledKenDic());
			Assert.False(fModuleInfo.IsInstalledHotTrans());
			Assert.False(fModuleInfo.IsInstalledMultiDB());
		}

		[Fact]
		public void LookupModeIsKeptInTheRegistry()
		{
			const string key = @"HKEY_CURRENT_USER\Software\DalleTia_Corp\KoryaV19\DictionaryBrowserLight";
			// The setter stores a number and the getter maps it to a different mode.
			// FROM_SOURCE_TO_TARGET_RECORD_SEARCH stores 1 and reads back as LOOKUP_QUICK.
			DictionaryBrowserLightHelper.LookupType = LOOKUPMODETYPE.FROM_SOURCE_TO_TARGET_RECORD_SEARCH;
			Assert.Equal(1, Registry.GetValue(key, "LookupType", null));
			Assert.Equal(LOOKUPMODETYPE.LOOKUP_QUICK, DictionaryBrowserLightHelper.LookupType);
			DictionaryBrowserLightHelper.LookupType = LOOKUPMODETYPE.FROM_TARGET_TO_SOURCE_RECORD_SEARCH;
			Assert.Equal(LOOKUPMODETYPE.LOOKUP_KENKYUSHA, DictionaryBrowserLightHelper.LookupType);
			// A stored 7 and a stored string both read back as GENERAL_RECORD_SEARCH.
			Registry.SetValue(key, "LookupType", 7);
			Assert.Equal(LOOKUPMODETYPE.GENERAL_RECORD_SEARCH, DictionaryBrowserLightHelper.LookupType);
			Registry.SetValue(key, "LookupType", "text");
			Assert.Equal(LOOKUPMODETYPE.GENERAL_RECORD_SEARCH, DictionaryBrowserLightHelper.LookupType);
		}
	}
}
