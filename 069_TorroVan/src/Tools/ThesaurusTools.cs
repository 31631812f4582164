/*
 * Looks up thesaurus links and concepts by code within given lists and returns the first match or
 * null; it also collects every link that touches a concept.
 */
using System;
using System.Collections.Generic;
using TorroVan.Messages;

namespace TorroVan.Tools
{
    public static class ThesaurusTools
    {
        /// <summary>
        /// A link matches when its type code equals the one sought and both its source and
        /// destination concept codes match. A missing concept counts as a null code, which matches
        /// only another missing concept. Type must be set on linkToFind and on every link checked,
        /// or reading Type.Code throws.
        /// </summary>
        public static MThesaurusLink FindLink(MThesaurusLink linkToFind,
                                              IList<MThesaurusLink> linkList)
        {
            String linkToFindSourceConceptCode = null;
            String linkToFindDestinationConceptCode = null;
            String linkToFindTypeCode = linkToFind.Type.Code;

            if(linkToFind.SourceConcept != null)
                linkToFindSourceConceptCode = linkToFind.SourceConcept.Code;
            if(linkToFind.DestinationConcept != null)
                linkToFindDestinationConceptCode = linkToFind.DestinationConcept.Code;


            foreach (MThesaurusLink link in linkList)
            {
                String linkSourceConceptCode = null;
                String linkDestinationConceptCode = null;
                String linkTypeCode = link.Type.Code;

                if (linkTypeCode != linkToFindTypeCode)
                    continue;

                if( link.SourceConcept != null)
                    linkSourceConceptCode = link.SourceConcept.Code;
                if( link.DestinationConcept != null)
                    linkDestinationConceptCode = link.DestinationConcept.Code;

                if (AreConceptCodesEquals(linkToFindSourceConceptCode, linkSourceConceptCode)
                    && AreConceptCodesEquals(linkToFindDestinationConceptCode, linkDestinationConceptCode))
                    return link;
            }

            return null;
        }

        /// <summary>
        /// String equality here is ordinal and case-sensitive, and null equals only null.
        /// </summary>
        private static bool AreConceptCodesEquals(string s, string strings)
        {
            return s == strings;
        }

        /// <summary>
        /// Compares the sought code's text with each concept's code text. A null argument throws
        /// before the loop starts.
        /// </summary>
        public static MThesaurusConcept FindConcept(MCode conceptToFind,
                                                    IList<MThesaurusConcept> conceptList)
        {
            if (conceptToFind == null)
                throw new Exception("Unable to search for null code");

            foreach (MThesaurusConcept concept in conceptList)
            {
                if (conceptToFind.Code == concept.Code.Code)
                    return concept;
            }

            return null;
        }

        /// <summary>
        /// Returns a new list, empty when nothing matches. A link whose source and destination both
        /// equal the concept is added once, because the || stops after the first true test.
        /// </summary>
        public static IList<MThesaurusLink> GetLinksForConcept(MCode concept, IList<MThesaurusLink> links)
        {
            IList<MThesaurusLink> myLinks = new List<MThesaurusLink>();

            foreach (MThesaurusLink link in links)
            {
                if (ComparisonTools.AreMCodeEquals(link.DestinationConcept, concept)
                    || ComparisonTools.AreMCodeEquals(link.SourceConcept, concept))
                        myLinks.Add(link);
            }

            return myLinks;
        }
    }
}
