/*
 * Stores five values of one type and records, through ValueType, which group was written last:
 * BasicValue, the plus/minus pair or the left/right pair.
 */
namespace EvtaTro.Tools.StrategyOptimizer.Model.Data
{
	public class CompositeValue<T>
	{
		private T m_BasicValue;
		private T m_PlusValue;
		private T m_MinusValue;
		private T m_LeftValue;
		private T m_RightValue;
		/// <summary>
		/// Holds the enum's default until a setter runs; each setter overwrites it, and writing one
		/// group never clears the values stored in the others.
		/// </summary>
		private CompositeValueType m_ValueType ;

		public CompositeValueType ValueType => m_ValueType;

		public T BasicValue
		{
			get
			{
				return m_BasicValue;
			}
			set
			{
				m_BasicValue = value;
				m_ValueType = CompositeValueType.Single;
			}
		}

		public T PlusValue
		{
			get { return m_PlusValue; }
			set 
			{
				m_PlusValue = value;
				m_ValueType = CompositeValueType.CompositeWithSign;
			}
		}

		public T MinusValue
		{
			get { return m_MinusValue; }
			set 
			{
				m_MinusValue = value;
				m_ValueType = CompositeValueType.CompositeWithSign;
			}
		}

		public T LeftValue
		{
			get { return m_LeftValue; }
			set 
			{
				m_LeftValue = value;
				m_ValueType = CompositeValueType.Composite;
			}
		}

		public T RightValue
		{
			get { return m_RightValue; }
			set 
			{
				m_RightValue = value;
				m_ValueType = CompositeValueType.Composite;
			}
		}
	}
}
