/*
 * Turns one XML element into a match criterion: the element name is the property name, and the
 * Operator, Value1 and Value2 attributes give the comparison and its bounds.
 */
using System;
using System.Xml;

namespace Quarilix.Matching.DataAccess
{
	/// <summary>
	/// A single match criterion read from an XML node.
	/// </summary>
	public class Criterion
	{
		public enum Relation: int
		{
			Equal=0,
			GreaterThan=1,
			GreaterThanOrEqual=2,
			LessThan=3,
			LessThanOrEqual=4,
			Between=5
		}

		private string parameterName;
		private string parameterValue1;
		private string parameterValue2;
		private Relation criterionRelation;

		public Criterion( XmlNode matchCriterion)
		{
			parameterName = matchCriterion.Name;
			// The operator is matched case-insensitively. An operator not listed below leaves
			// criterionRelation at its default value, Equal (0).
			string theOperator = matchCriterion.Attributes.GetNamedItem("Operator").Value;
			parameterValue1 = matchCriterion.Attributes.GetNamedItem("Value1").Value;
			switch (theOperator.ToLower())
			{
				case "equal":
					criterionRelation = Relation.Equal;
					break;
				case "greater":
					criterionRelation = Relation.GreaterThan;
					break;
				case "less":
					criterionRelation = Relation.LessThan;
					break;
				case "greaterequal":
					criterionRelation = Relation.GreaterThanOrEqual;
					break;
				case "lessequal":
					criterionRelation = Relation.LessThanOrEqual;
					break;
				case "between":
					criterionRelation = Relation.Between;
					// Value2 is read only for "between". For every other operator ParameterValue2
					// stays null.
					parameterValue2 = matchCriterion.Attributes.GetNamedItem("Value2").Value;
					break;
			}
		}
	
		public string ParameterName
		{
			get{ return parameterName;}
		}
	
		public string ParameterValue1
		{
			get{ return parameterValue1;}
		}
	
		public string ParameterValue2
		{
			get{ return parameterValue2;}
		}

		public Relation CriterionRelation
		{
			get{ return criterionRelation;}
		}

	}
}
