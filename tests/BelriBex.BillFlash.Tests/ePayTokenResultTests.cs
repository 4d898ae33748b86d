using System;
using System.Xml;
using Xunit;

namespace BelriBex.BillFlash.Tests
{
	// ePayTokenResult filled from each proxy's reply object and from a raw reply document.
	public class ePayTokenResultTests
	{
		[Fact]
		public void ABillFlashReplyFillsTheResult()
		{
			ePayTokenResult result = new ePayTokenResult();

			result.FillInResults(new com.billflash.PaymentAPIReturnObject
			{
				Status = 1,
				Description = "Paid",
				Data = new[] { new com.billflash.PaymentAPIRetValue { Amount = "80", Date = "2024-03-01T10:30:00", ConfirmationId = "C1", AccountNo = "A100", ccType = "VISA", ePayMethod = "CreditCard" } }
			});

			Assert.Equal(1, result.status);
			Assert.Equal(80f, result.amount);
			Assert.Equal(new DateTime(2024, 3, 1, 10, 30, 0), result.date);
			Assert.Equal("C1", result.confirmation_id);
			Assert.Equal("VISA", result.ccType);
		}

		[Fact]
		public void AHandyBillingReplyWithoutAPaymentKeepsTheEarlierValues()
		{
			ePayTokenResult result = new ePayTokenResult { account_no = "A100" };

			result.FillInResults(new com.handybilling.PaymentAPIReturnObject { Status = 0, Description = "Unpaid" });

			Assert.Equal("Unpaid", result.description);
			Assert.Equal("A100", result.account_no);
			Assert.Equal(DateTime.MinValue, result.date);
		}

		[Fact]
		public void ARawReplyFillsTheFieldsTheProxiesDoNotKnow()
		{
			XmlDocument reply = new XmlDocument();
			reply.LoadXml("<CheckEpayTokenStatusResult><Data><PaymentAPIRetValue><Amount>42</Amount><AccountNo>A7</AccountNo>" +
				"<TransactionType>Sale</TransactionType><MaskedActNum>****1111</MaskedActNum><CheckNumber>1001</CheckNumber>" +
				"</PaymentAPIRetValue></Data></CheckEpayTokenStatusResult>");
			ePayTokenResult result = new ePayTokenResult();

			result.FillInResults(reply, 1, "Paid", true, new BillFlash());

			Assert.Equal(1, result.status);
			Assert.Equal(42f, result.amount);
			Assert.Equal("A7", result.account_no);
			Assert.Equal("Sale", result.TransactionType);
			Assert.Equal("****1111", result.MaskedActNum);
			Assert.Null(result.AccountNumber);
			Assert.Equal("1001", result.CheckNumber);
		}
	}
}
