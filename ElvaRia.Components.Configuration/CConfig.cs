/*
 * Gathers one shared instance of each configuration section in public static fields. Code anywhere
 * can reach settings as CConfig.Player, CConfig.DVR and so on without creating its own.
 */
using Microsoft.Win32;

namespace ElvaRia.Components.Configuration
{
	/// <summary>
	/// The instance constructor does nothing, so all use goes through the static fields.
	/// </summary>
	public class CConfig
	{
		public CConfig()
		{
		}
		//************************************Public Properties************************************
		public static CC_ElvaRia ElvaRia = new CC_ElvaRia();
		public static CC_Player Player = new CC_Player();
		public static CC_DVR DVR = new CC_DVR();
		public static CC_Library Library = new CC_Library();
		public static CC_TalmeNex TalmeNex = new CC_TalmeNex();
		public static CC_ExchangeServer ExchangeServer = new CC_ExchangeServer();
		public static CC_MediaStore MediaStore = new CC_MediaStore();
		public static CC_Live Live = new CC_Live();
		public static CC_LiveLogs LiveLogs = new CC_LiveLogs();
		public static CC_Exchange Exchange = new CC_Exchange();
	}
}
