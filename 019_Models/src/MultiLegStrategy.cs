/*
 * Wraps a PT multi-leg strategy type and works out fixed facts about it once, in the constructor.
 * The leg count comes from explicit enum cases or, failing those, from substrings of the enum
 * name; the butterfly, condor, put and iron flags also come from the name. All fields are
 * readonly, so an instance never changes after construction. Equality and the hash code depend
 * only on the strategy type, and every other field is computed from it. The == and != operators
 * compare an instance with a bare enum value, not with another instance.
 */
using System;
using BridgeTraderInterfaces;


namespace Models
{
	public class MultiLegStrategy : IEquatable<MultiLegStrategy>
	{		
		#region Member Variables

		private readonly PTMultiLegStrategyType m_strategyType;
		private readonly int m_numberOfLegs;
		private readonly bool m_isButterfly, m_isCondor;
		private readonly bool m_isPut, m_isIron;

		#endregion


		#region Constructor

		/// <summary>
		/// Create a MultiLegStrategy with the specified PT strategy type.
		/// </summary>
		/// <param name="strategyType">Multileg strategy PT type.</param>
		public MultiLegStrategy( PTMultiLegStrategyType strategyType )
		{
			// set to default values
			m_strategyType = strategyType;
			string strategyTypeStr = m_strategyType.ToString();

			// The named single-leg and generic cases take priority, and only other types fall
			// through to the name matching below.
			switch ( m_strategyType )
			{
				case PTMultiLegStrategyType.Vanilla:
				case PTMultiLegStrategyType.Spot:
				case PTMultiLegStrategyType.Forward:
					m_numberOfLegs = 1;
					break;

				case PTMultiLegStrategyType.GenericTwoLeg:
				case PTMultiLegStrategyType.RiskReversal:
				   m_numberOfLegs = 2;
					break;

				case PTMultiLegStrategyType.GenericThreeLeg:
					m_numberOfLegs = 3;
					break;

				case PTMultiLegStrategyType.GenericFourLeg:
					m_numberOfLegs = 4;
					break;

				// Matching is ordinal, case-sensitive and checked in this order, so a name
				// containing both "Spread" and "Butterfly" gets 2 legs and no butterfly flag. A
				// name that matches none of these keeps a leg count of 0.
				default:
					if ( strategyTypeStr.Contains( "Spread" ) || strategyTypeStr.Contains( "Straddle" ) || strategyTypeStr.Contains( "Strangle" ) )
					{
						m_numberOfLegs = 2;
					}
					else if ( strategyTypeStr.Contains( "Butterfly" ) )
					{
						m_numberOfLegs = 3;
						m_isButterfly = true;
					}
					else if ( strategyTypeStr.Contains( "Condor" ) )
					{
						m_numberOfLegs = 4;
						m_isCondor = true;
					}
					break;
			}

			// These two flags are read from the name for every type, including the explicit cases
			// above. For example, a name containing both "Iron" and "Condor" ends with 4 legs and
			// with IsCondorStrategy and IsIronStrategy both set.
			if ( strategyTypeStr.Contains( "Put" ) )
			{
				m_isPut = true;
			}
			if ( strategyTypeStr.Contains( "Iron" ) )
			{
				m_isIron = true;
			}
		}

		#endregion


		#region Equality operators

		public override bool Equals( object obj )
		{
			// An argument that is not a MultiLegStrategy becomes null here and so compares
			// unequal.
			return Equals( obj as MultiLegStrategy );
		}
		public bool Equals( MultiLegStrategy other )
		{
			if ( other == null )
				return false;

			if ( ReferenceEquals( this, other ) )
				return true;

			return Equals( other.m_strategyType );
		}

		private bool Equals( PTMultiLegStrategyType otherStrategyType )
		{
			if ( m_strategyType != otherStrategyType )
				return false;
			return true;
		}
		public override int GetHashCode()
		{
			// Uses only the strategy type, so instances that are equal under Equals hash alike.
			return 17 + 23 * m_strategyType.GetHashCode();
		}
		#endregion

		#region Public methods

		public override string ToString()
		{
			// For a three-leg butterfly type this gives its enum name followed by " (3 leg(s))".
			return string.Format( "{0} ({1} leg(s))", m_strategyType, m_numberOfLegs );
		}

		#endregion

		#region Operators

		/// <summary>
		/// Comparing two MultiLegStrategy references with == never reaches this operator; that uses
		/// reference equality, so call Equals to compare by type.
		/// </summary>
		public static bool operator ==( MultiLegStrategy left, PTMultiLegStrategyType right )
		{
			// A null instance never equals any enum value, so != returns true for it.
			if ( ReferenceEquals( left, null ) )
				return false;
			return left.Equals( right );
		}

		public static bool operator !=( MultiLegStrategy left, PTMultiLegStrategyType right )
		{
			return !( left == right );
		}

		#endregion

		#region Properties

		/// <summary>
		/// Strategy PT type.
		/// </summary>
		public PTMultiLegStrategyType StrategyType{ get { return m_strategyType; } }
		/// <summary>
		/// Strategy number of positions.
		/// </summary>
		public int NumberOfLegs { get { return m_numberOfLegs; } }
		/// <summary>
		/// Strategy is put type.
		/// </summary>
		public bool IsPutStrategy { get { return m_isPut; } }
		/// <summary>
		/// Strategy is butterfly type.
		/// </summary>
		public bool IsButterflyStrategy { get { return m_isButterfly; } }
		/// <summary>
		/// Strategy is condor type.
		/// </summary>
		public bool IsCondorStrategy { get { return m_isCondor; } }
		/// <summary>
		/// Strategy is iron type.
		/// </summary>
		public bool IsIronStrategy { get { return m_isIron; } }
		
		#endregion
	}
}
