// Stand-in for System.Workflow.ComponentModel.Serialization.WorkflowMarkupSerializer (.NET Framework
// 3.x workflow): reads the rule-set markup (a .rules file) into a RuleSet. Only the markup a rule set
// of this program uses is understood: RuleSet/RuleSet.Rules/Rule with Rule.Condition
// (RuleExpressionCondition) and Rule.ThenActions/Rule.ElseActions (RuleStatementAction), their
// expressions and statements written as System.CodeDom objects (this, property references, method
// calls, binary operators, primitive values, assignments and expression statements).
using System.CodeDom;
using System.Collections.Generic;
using System.Globalization;
using System.Workflow.Activities.Rules;
using System.Xml;

namespace System.Workflow.ComponentModel.Serialization
{
	public class WorkflowMarkupSerializer
	{
		/// <summary>
		/// Returns the RuleSet the markup describes; markup whose root is not a RuleSet gives null.
		/// </summary>
		public object Deserialize(XmlReader reader)
		{
			XmlDocument doc = new XmlDocument();
			doc.Load(reader);
			XmlElement root = doc.DocumentElement;
			if (root == null || root.LocalName != "RuleSet")
				return null;

			RuleSet ruleSet = new RuleSet(root.GetAttribute("Name"));
			foreach (XmlElement ruleElement in Children(Property(root, "Rules")))
			{
				if (ruleElement.LocalName != "Rule")
					throw new NotSupportedException("Rule set element " + ruleElement.LocalName + " is not supported.");
				Rule rule = new Rule();
				rule.Name = ruleElement.GetAttribute("Name");
				rule.Priority = ruleElement.HasAttribute("Priority") ? int.Parse(ruleElement.GetAttribute("Priority"), CultureInfo.InvariantCulture) : 0;
				rule.Active = !ruleElement.HasAttribute("Active") || bool.Parse(ruleElement.GetAttribute("Active"));

				XmlElement condition = Single(Property(ruleElement, "Condition"));
				if (condition != null)
					rule.Condition = ReadExpression(Single(Property(condition, "Expression")));
				rule.ThenActions.AddRange(ReadActions(Property(ruleElement, "ThenActions")));
				rule.ElseActions.AddRange(ReadActions(Property(ruleElement, "ElseActions")));
				ruleSet.Rules.Add(rule);
			}
			return ruleSet;
		}

		private static List<CodeStatement> ReadActions(XmlElement actions)
		{
			List<CodeStatement> statements = new List<CodeStatement>();
			foreach (XmlElement action in Children(actions))
			{
				if (action.LocalName != "RuleStatementAction")
					throw new NotSupportedException("Rule action " + action.LocalName + " is not supported.");
				statements.Add(ReadStatement(Single(Property(action, "CodeDomStatement"))));
			}
			return statements;
		}

		private static CodeStatement ReadStatement(XmlElement e)
		{
			switch (e.LocalName)
			{
				case "CodeAssignStatement":
					return new CodeAssignStatement(ReadExpression(Single(Property(e, "Left"))), ReadExpression(Single(Property(e, "Right"))));
				case "CodeExpressionStatement":
					return new CodeExpressionStatement(ReadExpression(Single(Property(e, "Expression"))));
				default:
					throw new NotSupportedException("Statement " + e.LocalName + " is not supported.");
			}
		}

		private static CodeExpression ReadExpression(XmlElement e)
		{
			switch (e.LocalName)
			{
				case "CodeThisReferenceExpression":
					return new CodeThisReferenceExpression();
				case "CodePropertyReferenceExpression":
					return new CodePropertyReferenceExpression(ReadExpression(Single(Property(e, "TargetObject"))), e.GetAttribute("PropertyName"));
				case "CodeMethodInvokeExpression":
					XmlElement method = Single(Property(e, "Method"));
					CodeMethodInvokeExpression invoke = new CodeMethodInvokeExpression(
						ReadExpression(Single(Property(method, "TargetObject"))), method.GetAttribute("MethodName"));
					foreach (XmlElement parameter in Children(Property(e, "Parameters")))
						invoke.Parameters.Add(ReadExpression(parameter));
					return invoke;
				case "CodeBinaryOperatorExpression":
					return new CodeBinaryOperatorExpression(ReadExpression(Single(Property(e, "Left"))),
						(CodeBinaryOperatorType)Enum.Parse(typeof(CodeBinaryOperatorType), e.GetAttribute("Operator")),
						ReadExpression(Single(Property(e, "Right"))));
				case "CodePrimitiveExpression":
					// No Value element is a null; otherwise the element names the System type of the value.
					XmlElement value = Single(Property(e, "Value"));
					if (value == null)
						return new CodePrimitiveExpression(null);
					Type type = Type.GetType("System." + value.LocalName, true);
					return new CodePrimitiveExpression(Convert.ChangeType(value.InnerText, type, CultureInfo.InvariantCulture));
				default:
					throw new NotSupportedException("Expression " + e.LocalName + " is not supported.");
			}
		}

		/// <summary>The property element "Owner.Name" of an element, or null.</summary>
		private static XmlElement Property(XmlElement owner, string name)
		{
			if (owner == null)
				return null;
			foreach (XmlElement child in Children(owner))
			{
				if (child.LocalName == owner.LocalName + "." + name)
					return child;
			}
			return null;
		}

		private static XmlElement Single(XmlElement propertyElement)
		{
			foreach (XmlElement child in Children(propertyElement))
				return child;
			return null;
		}

		private static IEnumerable<XmlElement> Children(XmlElement e)
		{
			if (e == null)
				yield break;
			foreach (XmlNode node in e.ChildNodes)
			{
				if (node is XmlElement)
					yield return (XmlElement)node;
			}
		}
	}
}
