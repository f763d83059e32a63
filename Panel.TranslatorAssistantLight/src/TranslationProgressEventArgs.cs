/*
 * Carries one progress report from Translator: Done false with each sentence's consumed source
 * length, then Done true with zero when translation finishes.
 */
using System;

namespace Panel.TranslatorAssistantLight
{
	public class TranslationProgressEventArgs : EventArgs
	{
		public TranslationProgressEventArgs(bool done, int consumedInput)
		{
			fDone = done;
			fConsumedInput = consumedInput;
		}

		public bool Done
		{
			get { return fDone; }
			set { fDone = value; }
		}

		/// <summary>
		/// Consumed length of one sentence, not a running total, so a receiver must sum the values
		/// to track overall progress.
		/// </summary>
		public int ConsumedInput
		{
			get { return fConsumedInput; }
			set { fConsumedInput = value; }
		}

		private int fConsumedInput;
		private bool fDone;
	}
}
