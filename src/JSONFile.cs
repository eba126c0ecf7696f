using System;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Box2D.Common;

namespace Alien
{
    /// <summary>
    /// Reads values from an editor's JSON world export. Its state is static, so parsing a new file
    /// replaces the data seen by every instance.
    /// </summary>
    public class JSONFile
    {
        private static JObject worldFile;

        //WorldFile Body Object
        private static JArray bodyArray;

        //WorldFile Image object
        private static JArray imageArray;

        public void ParseJSON(string jsonStr)
        {
            // The body and image arrays are cached here, so ParseJSON must run before any other
            // getter.
            worldFile = JObject.Parse(jsonStr);
            bodyArray = GetWorldJArray("body");
            // A file with no images leaves imageArray null; GetImageSize handles this, but the
            // other image getters do not.
            imageArray = GetWorldJArray("image");
        }

        public int GetSize()
        {
            // Throws if the file had no body array.
            return bodyArray.Count;
        }

        public int GetImageSize()
        {
            if (imageArray == null)
            {
                return 0;
            }
            return imageArray.Count;
        }

        #region World properties
        /// <summary>
        /// Gets the Int of the world's custom property, if invalid Property returns default value.
        /// </summary>
        public int GetWorldCustomPropertyInt(string property, int defaultvalue)
        {
            if (GetWorldCustomPropertyObject(property) != null)
            {
                // Reads the "int" slot of the property object. The value must be stored under the
                // key that matches the requested type.
                return (int)GetWorldCustomPropertyObject(property)["int"];
            }
            return defaultvalue;
        }

        /// <summary>
        /// Gets the string of the world's custom property, if invalid Property returns default value.
        /// </summary>
        public string GetWorldCustomPropertyString(string property, string defaultvalue)
        {
            if (GetWorldCustomPropertyObject(property) != null)
            {
                return (string)GetWorldCustomPropertyObject(property)["string"];
            }
            return defaultvalue;
        }

        /// <summary>
        /// Gets the bool of the world's custom property, if invalid Property returns default value.
        /// </summary>
        public bool GetWorldCustomPropertyBool(string property, bool defaultvalue)
        {
            if (GetWorldCustomPropertyObject(property) != null)
            {
                return (bool)GetWorldCustomPropertyObject(property)["bool"];
            }
            return defaultvalue;
        }

        /// <summary>
        /// Gets the object of the world's custom property, if invalid Property returns null.
        /// </summary>
        private JObject GetWorldCustomPropertyObject(string property)
        {
            // Properties are matched by name, first match wins, so a duplicate name shadows the
            // later entries.
            if (worldFile["customProperties"] != null)
            {
                JArray customPropertiesArray = (JArray)worldFile["customProperties"];

                int propertyCount = customPropertiesArray.Count;
                for (int j = 0; j < propertyCount; j++)
                {
                    // Every entry must have a name; an entry without one makes Equals throw.
                    string name = (string)worldFile["customProperties"][j]["name"];
                    if (name.Equals(property))
                    {
                        return (JObject)worldFile["customProperties"][j];
                    }
                }
            }
            return null;
        }
        #endregion

        public string GetBodyString(int index, string value)
        {
            return (string)bodyArray[index][value];
        }

        #region Body Properties
        public string GetBodyName(int index)
        {
            return GetBodyString(index, "name");
        }

        /// <summary>
        /// Gets the body's custom PropertyObject string of "BodyType" type, if null returns default value of "None"
        /// </summary>
        public string GetBodyType(int index)
        {
            return GetBodyCustomPropertyString(index, "BodyType", "None");
        }

        public string GetBodyScript(int index)
        {
            return GetBodyCustomPropertyString(index, "Script", "");
        }

        /// <summary>
        /// Gets the body's custom PropertyObject string of "ImpactSound" type, if null returns default value of ""
        /// </summary>
        public string GetBodySound(int index)
        {
            return GetBodyCustomPropertyString(index, "ImpactSound", "");
        }

        /// <summary>
        /// Gets the body's custom PropertyObject int of "PowerX" type, if null returns default value input
        /// </summary>
        public int GetBodyPowerX(int index, int defaultval)
        {
            return GetBodyCustomPropertyInt(index, "PowerX", defaultval);
        }

        /// <summary>
        /// Gets the body's custom PropertyObject int of "PowerY" type, if null returns default value input
        /// </summary>
        public int GetBodyPowerY(int index, int defaultval)
        {
            return GetBodyCustomPropertyInt(index, "PowerY", defaultval);
        }

        public float GetBodyDuration(int index, float defaultval)
        {
            return GetBodyCustomPropertyFloat(index, "Duration", defaultval);
        }

        /// <summary>
        /// Gets the body's of int containing custom properties, if no property is found return default value
        /// </summary>
        /// <param name="index"></param> body index
        /// <param name="property"></param>Custom Property Type
        /// <param name="defaultValue"></param> default value if not found
        public int GetBodyCustomPropertyInt(int index, string property, int defaultValue)
        {
            if (GetBodyCustomPropertyObject(index, property) == null)
            {
                return defaultValue;
            }
            // The property object is looked up twice, once to test and once to read. The result is
            // the same because the data does not change in between.
            return (int)GetBodyCustomPropertyObject(index, property)["int"];
        }

        /// <summary>
        /// Gets the body's of float containing custom properties, if no property is found return default value
        /// </summary>
        /// <param name="index"></param> body index
        /// <param name="property"></param>Custom Property Type
        /// <param name="defaultValue"></param> default value if not found
        public float GetBodyCustomPropertyFloat(int index, string property, float defaultValue)
        {
            if (GetBodyCustomPropertyObject(index, property) == null)
            {
                return defaultValue;
            }
            return (float)GetBodyCustomPropertyObject(index, property)["float"];
        }
        
        /// <summary>
        /// Gets the Vector2 object of a body's custom property, if no property is found return zero vector.
        /// </summary>
        public b2Vec2 GetBodyCustomPropertyVec2(int index, string property)
        {
            // Stays zero when the property is missing, so a missing value and an explicit (0, 0)
            // look the same.
            b2Vec2 resultVector = b2Vec2.Zero;
            JObject customJObject = GetBodyCustomPropertyObject(index, property);
            if (customJObject != null)
            {
                resultVector.x = (float)customJObject["vec2"]["x"];
                resultVector.y = (float)customJObject["vec2"]["y"];
            }
            return resultVector;
        }

        /// <summary>
        /// Gets the body's custom PropertyObject string of "Child" type, if null returns default value of ""
        /// </summary>
        public string GetChildBody(int index)
        {
            return GetBodyCustomPropertyString(index, "Child", "");
        }
        /// <summary>
        /// Gets the body's of string containing custom properties, if no property is found return default value.
        /// </summary>
        /// <param name="defaultValue"></param> default value
        public string GetBodyCustomPropertyString(int index, string property, string defaultValue)
        {
            if (GetBodyCustomPropertyObject(index, property) == null)
            {
                return defaultValue;
            }
            return (string)GetBodyCustomPropertyObject(index, property)["string"];
        }

        /// <summary>
        /// Gets the body's custom properties object, if no property is found return null.
        /// </summary>
        private JObject GetBodyCustomPropertyObject(int index, string property)
        {
            // Bodies without a customProperties key give null here and return null below rather
            // than throwing.
            JArray customPropertiesArray = (JArray)bodyArray[index]["customProperties"];

            if (customPropertiesArray == null)
            {
                return null;
            }

            int propertyCount = customPropertiesArray.Count;

            for (int j = 0; j < propertyCount; j++)
            {
                string name = (string)bodyArray[index]["customProperties"][j]["name"];
                if (name.Equals(property))
                {
                    return (JObject)bodyArray[index]["customProperties"][j];
                }
            }

            return null;
        }

        public JArray GetBodyArray(int index, string value)
        {
            return (JArray)bodyArray[index][value];
        }

        public float GetBodyFloat(int index, string value)
        {
            return (float)bodyArray[index][value];
        }

        public float GetBodyFloat(int index, string value, string value2)
        {
            return (float)GetBodyJObject(index, value)[value2];
        }

        public JObject GetBodyJObject(int index, string value)
        {
            return (JObject)bodyArray[index][value];
        }

        public JArray GetBodyJArray(int index, string value)
        {
            return (JArray)bodyArray[index][value];
        }

        /// <summary>
        /// Gets the body's fixture float value, if not found return default value
        /// </summary>
        /// <param name="pDefault"></param> default value
        public float GetBodyFixtureFloat(int index, int fixtureindex, string value, float pDefault)
        {
            // The fixture is indexed directly, so fixtureindex must be below GetFixtureCount or
            // this throws.
            if (GetBodyFixture(index)[fixtureindex][value] == null)
            {
                return pDefault;
            }

            return (float)GetBodyFixture(index)[fixtureindex][value];
        }

        /// <summary>
        /// Gets the body's fixture bool value, if not found return default value
        /// </summary>
        public bool GetBodyFixtureBool(int index, int fixtureIndex, string value, bool pDefault)
        {
            if (GetBodyFixture(index)[fixtureIndex][value] == null)
            {
                return pDefault;
            }

            return (bool)GetBodyFixture(index)[fixtureIndex][value];
        }

        /// <summary>
        /// Gets the body gravity scale value, if not found return default as 1.0f
        /// </summary>
        public float GetBodyGravityScale(int index)
        {
            // Box2D's neutral gravity scale of 1 is used when the export omits it.
            if (bodyArray[index]["gravityScale"] == null)
            {
                return 1;
            }

            return (float)bodyArray[index]["gravityScale"];
        }

        public int GetFixtureCount(int index)
        {
            return GetBodyFixture(index).Count;
        }

        public JArray GetFixtureShapeVerticesX(int index, int fixtureIndex, string shape)
        {
            return (JArray)GetBodyFixture(index)[fixtureIndex][shape]["vertices"]["x"];
        }

        public JArray GetFixtureShapeVerticesY(int index, int fixtureIndex, string shape)
        {
            return (JArray)GetBodyFixture(index)[fixtureIndex][shape]["vertices"]["y"];
        }

        public int GetFixtureShapeVerticesCount(int index, int fixtureIndex, string shape)
        {
            return GetFixtureShapeVerticesX(index, fixtureIndex, shape).Count;
        }

        public float GetFixtureShapeVerticeX(int index, int fixtureIndex, string shape, int vertexIndex)
        {
            return (float)GetFixtureShapeVerticesX(index, fixtureIndex, shape)[vertexIndex];
        }
        #endregion

        public float GetWorldGravity(string value)
        {
            return (float)worldFile["gravity"][value];
        }

        public float GetFixtureShapeVerticeY(int index, int fixtureIndex, string shape, int vertexIndex)
        {
            return (float)GetFixtureShapeVerticesY(index, fixtureIndex, shape)[vertexIndex];
        }

        public JArray GetBodyFixture(int index)
        {
            return GetBodyJArray(index, "fixture");
        }

        public string GetWorldString(string value)
        {
            return (string)worldFile[value];
        }

        public float GetWorldFloat(string value)
        {
            return (float)worldFile[value];
        }

        public int GetWorldInt(string value)
        {
            return (int)worldFile[value];
        }

        public float GetWorldFloat(string value, string value2)
        {
            return (float)worldFile[value][value2];
        }

        /// <summary>
        /// The catch covers a value that is not an array, such as an object, which makes the cast
        /// throw. A missing key simply gives null.
        /// </summary>
        public JArray GetWorldJArray(string value)
        {
            try
            {
                return (JArray)worldFile[value];
            }
            catch (Exception e)
            {
                Logger.Print(this.GetType(), e.Message);
                return null;
            }
        }

        public float GetBodyCirclePosition(int index, string value)
        {
            // Reads only the first fixture, so circle bodies are expected to have their circle in
            // fixture 0.
            return (float)GetBodyFixture(index)[0]["circle"]["center"][value];
        }

        public float GetBodyCircleRadius(int index)
        {
            return (float)GetBodyFixture(index)[0]["circle"]["radius"];
        }

        #region Image Properties

        public string GetImageName(int index)
        {
            return GetImageString(index, "name");
        }

        /// <summary>
        /// Gets the image's custom PropertyObject string of "type" type, if null returns default value of "None"
        /// </summary>
        public string GetImageType(int index)
        {
            return GetImageCustomPropertyString(index, "type", "None");
        }

        public string GetImageString(int index, string value)
        {
            return (string)imageArray[index][value];
        }

        /// <summary>
        /// Gets the image's custom properties of a string type, if not found return  the default
        /// </summary>
        /// <param name="defaultvalue"></param> default Value
        public string GetImageCustomPropertyString(int index, string Property, string defaultvalue)
        {
            if (GetImageCustomPropertyObject(index, Property) == null)
            {
                return defaultvalue;
            }
            return (string)GetImageCustomPropertyObject(index, Property)["string"];
        }

        /// <summary>
        /// Gets the image's custom properties, if not found return null
        /// </summary>
        private JObject GetImageCustomPropertyObject(int index, string Property)
        {
            JArray customPropertiesArray = (JArray)imageArray[index]["customProperties"];
            if (customPropertiesArray != null)
            {
                int propertyCount = customPropertiesArray.Count;
                for (int j = 0; j < propertyCount; j++)
                {
                    string name = (string)customPropertiesArray[j]["name"];
                    if (name.Equals(Property))
                    {
                        return (JObject)customPropertiesArray[j];
                    }
                }
            }
            return null;
        }

        public JArray GetImageArray(int index, string value)
        {
            return (JArray)imageArray[index][value];
        }

        public float GetImageFloat(int index, string value, float pDefault)
        {
            if (imageArray[index][value] == null)
            {
                return pDefault;
            }

            return (float)imageArray[index][value];
        }

        public float GetImageCenter(int index, string value)
        {
            return (float)imageArray[index]["center"][value];
        }

        public JObject GetImageJObject(int index, string value)
        {
            return (JObject)imageArray[index][value];
        }

        public JArray GetImageJArray(int index, string value)
        {
            return (JArray)imageArray[index][value];
        }

        /// <summary>
        /// Gets the image's scale using pixels per unit cast
        /// </summary>
        public float GetImageScale(int index)
        {
            // Scale is relative to 32 pixels per unit. Example: 64 gives 0.5, 16 gives 2. A value
            // of 0 gives infinity, because this is float division.
            return Constants.PtmRatio / GetImageCustomPropertyInt(index, "pixelsperunit", 32);
        }

        /// <summary>
        /// Gets the image's custom properties of a float type, if not found return the default
        /// </summary>
        private float GetImageCustomPropertyFloat(int index, string property, float defaultValue)
        {
            if (GetImageCustomPropertyObject(index, property) == null)
            {
                return defaultValue;
            }
            return (float)GetImageCustomPropertyObject(index, property)["float"];
        }
    
        /// <summary>
        /// Gets the image's custom properties of a int type, if not found return the default
        /// </summary>
        private int GetImageCustomPropertyInt(int index, string property, int defaultValue)
        {
            if (GetImageCustomPropertyObject(index, property) == null)
            {
                return defaultValue;
            }
            return (int)GetImageCustomPropertyObject(index, property)["int"];
        }

        /// <summary>
        /// Gets the image's int value, if not found return default 0
        /// </summary>
        public int GetImageInt(int index, string value)
        {
            // A missing value gives 0, which cannot be told apart from a stored 0.
            if (imageArray[index][value] == null)
            {
                return 0;
            }

            return (int)imageArray[index][value];
        }

        /// <summary>
        /// Gets the image's bool value, if not found return default false
        /// </summary>
        public bool GetImageBool(int index, string value)
        {
            if (imageArray[index][value] == null)
            {
                return false;
            }

            return (bool)imageArray[index][value];
        }

        /// <summary>
        /// Gets the image's angle value, if not found return default 0f
        /// </summary>
        public float GetImageAngle(int index)
        {
            return GetImageFloat(index, "angle", 0.0f);
        }
        #endregion
    }
}
