/*
 * Writes one entity as a titled text block: a header underlined with macrons, then name, address,
 * city-state-zip and up to three telephone lines. Each part is skipped when empty, and both
 * private helpers return either an empty string or text ending in a newline, so a missing name or
 * location adds no line. Numbers and zip codes are rendered through EdiFormatter.
 */
using System;
using System.Text;
using BelriBex.Shared.DataAccess;

namespace BelriBex.Edi.Edi271.DataTransformation
{
    /// <summary>
    /// Responsibilties:
    /// 1) Show a certain specific entity from a 271 response.  (This is akin to the chart / grid you see for
    ///    our 270/271 system, i.e 'ReceiverName, Subscriber Names etc.)
    /// </summary>
    public class LocationEntityOutputFormatter : OutputFormatter
	{
        #region Public Methods

        /// <summary>
        /// The description becomes the title, preceded by a newline and underlined with one macron
        /// per character; for example "Patient - Subscriber" gets 20.
        /// </summary>
        public string OutputEntityAsText(LocationEntity entity, string description)
        {
            System.Text.StringBuilder text = new System.Text.StringBuilder();
            text.Append(string.Format("\n{0}\n", description));
            text.Append('\u00af', description.Length);
            text.Append("\n");

            text.Append(FormatEntityName(entity));

            if (!entity.Address.Equals(string.Empty))
            {
                text.Append(entity.Address + "\n");
            }

            text.Append(FormatCityStateZip(entity));

            if (!entity.ContactNumberOne.Equals(string.Empty))
            {
                // Each non-empty contact number becomes its own "Telephone:" line with the number
                // reformatted by EdiFormatter; all three are labelled alike.
                text.Append(string.Format("{0} {1}\n", "Telephone:", EdiFormatter.FormatValue(entity.ContactNumberOne, EdiOutputFormat.TelephoneNumber)));
            }

            if (!entity.ContactNumberTwo.Equals(string.Empty))
            {
                text.Append(string.Format("{0} {1}\n", "Telephone:", EdiFormatter.FormatValue(entity.ContactNumberTwo, EdiOutputFormat.TelephoneNumber)));
            }

            if (!entity.ContactNumberThree.Equals(string.Empty))
            {
                text.Append(string.Format("{0} {1}\n", "Telephone:", EdiFormatter.FormatValue(entity.ContactNumberThree, EdiOutputFormat.TelephoneNumber)));
            }

            return text.ToString();
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// Joins the trimmed first and last names with one space only when both yield text, e.g.
        /// first "A" and last "B" give "A B\n"; if neither does, it returns an empty string with no
        /// newline.
        /// </summary>
        private string FormatEntityName(LocationEntity entity)
        {
            System.Text.StringBuilder entityName = new System.Text.StringBuilder();

            if (!entity.FirstName.Equals(string.Empty))
            {
                entityName.Append(entity.FirstName.Trim());
            }

            if (!entity.LastName.Equals(string.Empty))
            {
                if (entityName.Length > 0)
                {
                    entityName.Append(" ");
                }

                entityName.Append(entity.LastName.Trim());
            }


            if (entityName.Length > 0)
            {
                entityName.Append("\n");
            }

            return entityName.ToString();
        }

        /// <summary>
        /// Builds "city, state" when both are present after trimming, otherwise whichever one is,
        /// then adds the formatted zip after a space; e.g. "Springfield", " IL " and a zip give
        /// "Springfield, IL " plus the zip as EdiFormatter renders it, then a newline.
        /// </summary>
        private string FormatCityStateZip(LocationEntity entity)
        {
            System.Text.StringBuilder cityStateZip = new System.Text.StringBuilder();
            String city = entity.City.Trim();
            String state = entity.State.Trim();
            String zip = entity.ZipCode.Trim();


            if (!city.Equals(string.Empty) && !state.Equals(string.Empty))
            {

                cityStateZip.Append(string.Format("{0}, {1}", city, state));
            }
            else if (!city.Equals(string.Empty))
            {
                cityStateZip.Append(city);
            }
            else if (!state.Equals(string.Empty))
            {
                cityStateZip.Append(state);
            }

            if (!zip.Equals(string.Empty))
            {
                // A zip on its own still forms a line, with no leading space because the builder
                // is still empty.
                if (cityStateZip.Length > 0)
                {
                    cityStateZip.Append(" ");
                }

                cityStateZip.Append(EdiFormatter.FormatValue(zip, EdiOutputFormat.ZipCode));
            }

            if (cityStateZip.Length > 0)
            {
                cityStateZip.Append("\n");
            }

            return cityStateZip.ToString();
        }
        #endregion
    }
}
