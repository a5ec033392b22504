/*
 * An account list item whose value string is the person number when the wrapped object is an
 * accountInfoStruct. For any other object it is that object's own ToString.
 */
using BridgeTraderInterfaces;

namespace Models
{
	public class PTAccountListItem : PTListItem<object>
	{
		public override string value
		{
			get
			{
				// The type test fails for null, so a null object falls to the else branch and
				// yields null.
				if ( valueObject is accountInfoStruct )
				{
					accountInfoStruct accountInfo = (accountInfoStruct)valueObject;
					return accountInfo.PersonNumber.ToString();
				}
				else
				{
					if ( valueObject != null )
						return valueObject.ToString();
					else
						return null;
				}
			}
		}

		public PTAccountListItem( object value, string display ) : base( value, display )
		{
		}
	}
}
