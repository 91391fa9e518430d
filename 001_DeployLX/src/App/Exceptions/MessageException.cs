/*
 * An exception that carries only a caller-supplied message and no inner exception.
 */
using System;

namespace App.Exceptions
{
	internal class MessageException : Exception
	{
		public MessageException(string message) : base(message)
		{
		}
	}
}
