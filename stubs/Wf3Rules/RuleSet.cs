// Stand-in for System.Workflow.Activities.Rules (.NET Framework 3.x workflow rules): RuleSet,
// RuleExecution and RuleValidation as 012 BelriBex.Edi's RulesManager uses them. A rule set
// executes its active rules once each, highest Priority first (equal priorities by name), as the
// framework does with chaining off: a rule whose condition holds runs its then-actions, otherwise
// its else-actions. Conditions and actions are CodeDom trees evaluated by reflection against the
// execution's "this" object; the forms understood are those WorkflowMarkupSerializer reads.
using System.CodeDom;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Workflow.ComponentModel.Compiler;

namespace System.Workflow.Activities.Rules
{
	public class RuleSet
	{
		internal RuleSet(string name)
		{
			Name = name;
		}

		internal string Name { get; private set; }

		internal List<Rule> Rules { get; } = new List<Rule>();

		public void Execute(RuleExecution ruleExecution)
		{
			IEnumerable<Rule> ordered = Rules.Where(r => r.Active)
				.OrderByDescending(r => r.Priority).ThenBy(r => r.Name, StringComparer.Ordinal);
			foreach (Rule rule in ordered)
			{
				bool holds = rule.Condition == null || (bool)Evaluate(rule.Condition, ruleExecution.ThisObject);
				foreach (CodeStatement statement in holds ? rule.ThenActions : rule.ElseActions)
					Run(statement, ruleExecution.ThisObject);
			}
		}

		private static void Run(CodeStatement statement, object thisObject)
		{
			if (statement is CodeAssignStatement)
			{
				CodeAssignStatement assign = (CodeAssignStatement)statement;
				CodePropertyReferenceExpression left = assign.Left as CodePropertyReferenceExpression;
				if (left == null)
					throw new NotSupportedException("Only a property can be assigned.");
				object target = Evaluate(left.TargetObject, thisObject);
				GetProperty(target, left.PropertyName).SetValue(target, Evaluate(assign.Right, thisObject), null);
			}
			else if (statement is CodeExpressionStatement)
			{
				Evaluate(((CodeExpressionStatement)statement).Expression, thisObject);
			}
			else
			{
				throw new NotSupportedException("Statement " + statement.GetType().Name + " is not supported.");
			}
		}

		private static object Evaluate(CodeExpression expression, object thisObject)
		{
			if (expression is CodeThisReferenceExpression)
				return thisObject;

			if (expression is CodePrimitiveExpression)
				return ((CodePrimitiveExpression)expression).Value;

			if (expression is CodePropertyReferenceExpression)
			{
				CodePropertyReferenceExpression property = (CodePropertyReferenceExpression)expression;
				object target = Evaluate(property.TargetObject, thisObject);
				return GetProperty(target, property.PropertyName).GetValue(target, null);
			}

			if (expression is CodeMethodInvokeExpression)
			{
				CodeMethodInvokeExpression invoke = (CodeMethodInvokeExpression)expression;
				object target = Evaluate(invoke.Method.TargetObject, thisObject);
				object[] arguments = new object[invoke.Parameters.Count];
				for (int i = 0; i < arguments.Length; i++)
					arguments[i] = Evaluate(invoke.Parameters[i], thisObject);
				MethodInfo method = Target(target, invoke.Method.MethodName).GetMethods(BindingFlags.Public | BindingFlags.Instance)
					.FirstOrDefault(m => m.Name == invoke.Method.MethodName && m.GetParameters().Length == arguments.Length);
				if (method == null)
					throw new MissingMethodException(target.GetType().FullName, invoke.Method.MethodName);
				return method.Invoke(target, arguments);
			}

			if (expression is CodeBinaryOperatorExpression)
			{
				CodeBinaryOperatorExpression binary = (CodeBinaryOperatorExpression)expression;
				switch (binary.Operator)
				{
					case CodeBinaryOperatorType.BooleanAnd:
						return (bool)Evaluate(binary.Left, thisObject) && (bool)Evaluate(binary.Right, thisObject);
					case CodeBinaryOperatorType.ValueEquality:
						return Equals(Evaluate(binary.Left, thisObject), Evaluate(binary.Right, thisObject));
					case CodeBinaryOperatorType.IdentityInequality:
						return !Equals(Evaluate(binary.Left, thisObject), Evaluate(binary.Right, thisObject));
					default:
						throw new NotSupportedException("Operator " + binary.Operator + " is not supported.");
				}
			}

			throw new NotSupportedException("Expression " + expression.GetType().Name + " is not supported.");
		}

		private static PropertyInfo GetProperty(object target, string name)
		{
			PropertyInfo property = Target(target, name).GetProperty(name, BindingFlags.Public | BindingFlags.Instance);
			if (property == null)
				throw new MissingMemberException(target.GetType().FullName, name);
			return property;
		}

		/// <summary>The type whose member is referenced; a member of null fails as in the framework.</summary>
		private static Type Target(object target, string member)
		{
			if (target == null)
				throw new NullReferenceException("The target of " + member + " is null.");
			return target.GetType();
		}
	}

	internal class Rule
	{
		internal string Name;
		internal int Priority;
		internal bool Active = true;
		internal CodeExpression Condition;
		internal List<CodeStatement> ThenActions = new List<CodeStatement>();
		internal List<CodeStatement> ElseActions = new List<CodeStatement>();
	}

	/// <summary>The rule set's "this" object, with the validation made for its type.</summary>
	public class RuleExecution
	{
		public RuleExecution(RuleValidation validation, object thisObject)
		{
			Validation = validation;
			ThisObject = thisObject;
		}

		internal RuleValidation Validation { get; private set; }

		internal object ThisObject { get; private set; }
	}

	/// <summary>Names the type the rules run against.</summary>
	public class RuleValidation
	{
		public RuleValidation(Type thisType, ITypeProvider typeProvider)
		{
			ThisType = thisType;
		}

		internal Type ThisType { get; private set; }
	}
}

namespace System.Workflow.ComponentModel.Compiler
{
	/// <summary>The type provider a RuleValidation may be given; the callers pass none.</summary>
	public interface ITypeProvider
	{
	}
}
